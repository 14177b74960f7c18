<?xml version="1.0" encoding="utf-8"?>
<!-- Menu transform (MenuTransform: compiled at start; run on Menu.xml with OutputType CBF or LAYOUTDEF, gCheckSum, gMenuType
     and the menu code generator under urn:MenuTransformCodeGen). Plainest form: the menu's component definition (of the designer's version, 11.1.0; a Menu named as the menu
     file, generated in Menu Panels, as the build asks of a component; its type, orientation and device size, as PanelTemplate and the Header, Footer & Menu tab read a menu's back) with two buttons per menu item, the item on the page style's shared
     Menu_Item control and its highlighted form on Menu_Item_Highlighted (name, text, page and roles, as PredefinedMenuBuilder and the
     menu editor read them back), and a layout of one row with a cell per item, in a prolog and epilog (a control's markup, which a page holds: a page's layout that takes none is written as a whole document). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:cg="urn:MenuTransformCodeGen" exclude-result-prefixes="cg">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:param name="OutputType" select="'CBF'" />
  <xsl:param name="gCheckSum" select="''" />
  <xsl:param name="gMenuType" select="'Menu'" />
  <xsl:template match="/">
    <xsl:choose>
      <xsl:when test="$OutputType = 'LAYOUTDEF'">
        <LayoutDefinition>
          <Layout Name="{cg:GetMenuName()}" Type="PageLayout" PanelControlName="{cg:GetMenuName()}">
            <Prolog>&lt;div&gt;</Prolog>
            <Epilog>&lt;/div&gt;</Epilog>
            <Row Type="None">
              <xsl:call-template name="MenuCells">
                <xsl:with-param name="i" select="1" />
              </xsl:call-template>
            </Row>
          </Layout>
        </LayoutDefinition>
      </xsl:when>
      <xsl:otherwise>
        <ComponentDefinition xmlns="http://www.galvavik.com/designer">
          <Generator>GalvaVik Designer</Generator>
          <Version>11.1.0</Version>
          <Self>
            <Type>Menu</Type>
            <Name><xsl:value-of select="cg:GetMenuName()" /></Name>
            <GenerateDirectory>Menu Panels</GenerateDirectory>
            <MenuType><xsl:value-of select="$gMenuType" /></MenuType>
            <MenuOrientation><xsl:choose><xsl:when test="cg:IsHorizontalMenu()">Horizontal</xsl:when><xsl:otherwise>Vertical</xsl:otherwise></xsl:choose></MenuOrientation>
            <DeviceSize>Large</DeviceSize>
          </Self>
          <ComposedOf>
            <xsl:call-template name="MenuItems">
              <xsl:with-param name="i" select="1" />
            </xsl:call-template>
          </ComposedOf>
        </ComponentDefinition>
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>
  <xsl:template name="MenuCells">
    <xsl:param name="i" />
    <xsl:if test="$i &lt;= cg:GetTableList()">
      <Cell><Value>&lt;GEN:Button NAME="<xsl:value-of select="cg:GetMenuComponent('MenuItem', $i)" />"/&gt;</Value></Cell>
      <xsl:call-template name="MenuCells">
        <xsl:with-param name="i" select="$i + 1" />
      </xsl:call-template>
    </xsl:if>
  </xsl:template>
  <xsl:template name="MenuItems">
    <xsl:param name="i" />
    <xsl:if test="$i &lt;= cg:GetTableList()">
      <xsl:call-template name="MenuButton">
        <xsl:with-param name="name" select="cg:GetMenuComponent('MenuItem', $i)" />
        <xsl:with-param name="i" select="$i" />
      </xsl:call-template>
      <xsl:call-template name="MenuButton">
        <xsl:with-param name="name" select="cg:GetMenuComponent('MenuItemHilited', $i)" />
        <xsl:with-param name="i" select="$i" />
        <xsl:with-param name="control" select="'Menu_Item_Highlighted'" />
      </xsl:call-template>
      <xsl:call-template name="MenuItems">
        <xsl:with-param name="i" select="$i + 1" />
      </xsl:call-template>
    </xsl:if>
  </xsl:template>
  <xsl:template name="MenuButton">
    <xsl:param name="name" />
    <xsl:param name="i" />
    <xsl:param name="control" select="'Menu_Item'" />
    <ContainedComponent xmlns="http://www.galvavik.com/designer">
      <Name><xsl:value-of select="$name" /></Name>
      <Type>Button</Type>
      <Layout>..\Shared\<xsl:value-of select="$control" /><xsl:if test="not(cg:IsHorizontalMenu())">Vertical</xsl:if>.ascx</Layout>
      <PassthroughAttributes>
        <Attribute><Name>Button-Text</Name><Value><xsl:value-of select="cg:GetMenuText($i)" /></Value></Attribute>
        <Attribute><Name>Button-RedirectURL</Name><Value><xsl:value-of select="cg:GetRedirectURL($i)" /></Value></Attribute>
        <Attribute><Name>RequiredRoles</Name><Value><xsl:value-of select="cg:GetRequireRoles($i)" /></Value></Attribute>
      </PassthroughAttributes>
    </ContainedComponent>
  </xsl:template>
</xsl:stylesheet>
