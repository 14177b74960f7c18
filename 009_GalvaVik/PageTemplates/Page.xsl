<?xml version="1.0" encoding="utf-8"?>
<!-- Page definition to component definition (PageCreator: compiled at start, run for each new page with gOutputType and gCheckSum).
     Plainest form: of the designer's version (11.1.0, that of its libraries), the page (Self: its Type, Page when it names none, its Name, the folder its files are generated in, its definition's path (Layout, '/' its separator, as List Pages Using This Master Page lists it) and the master page it takes, if any) composed of its panels, each a component of its name bound to its table
     (Type Table for a panel of many records, Record for one), of its style (PanelStyle, the prototype in Designer/PanelStyles.xml the layout editor reads) when it names one,
     a table's with its Number of rows (PageSize), a related table's with its key to the panel it is on (Querys), and its pagination, when it has one, a component of the pagination's name bound to it (InternalUse:TableControl, as BindPagination binds it),
     and a component for each of its filters' controls (its name, or its from and to names for a range), of the filter's type on its field and table,
     and for each of its searches (a SearchFilter on its table, its label a Text 'Search', its button a Button of its table treated as a filter),
     and for each New and row Delete button its panel shows (a Button of its table bound to the panel, InternalUse:TableControl, its text its tool tip's, the Delete's ConfirmMessage DeleteConfirm, as the page builder binds it);
     a page has its title, a Literal named PageTitle whose Text is the page's Title (its Name when it has none). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns="http://www.galvavik.com/designer">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:param name="gOutputType" select="'CBF'" />
  <xsl:param name="gCheckSum" select="''" />
  <xsl:template match="/PageDefinition">
    <ComponentDefinition>
      <Generator>GalvaVik Designer</Generator>
      <Version>11.1.0</Version>
      <Self>
        <Type><xsl:choose><xsl:when test="normalize-space(Self/Type)"><xsl:value-of select="Self/Type" /></xsl:when><xsl:otherwise>Page</xsl:otherwise></xsl:choose></Type>
        <Name><xsl:value-of select="Self/Name" /></Name>
        <GenerateDirectory><xsl:value-of select="Self/GenerateDirectory" /></GenerateDirectory>
        <xsl:if test="normalize-space(Self/Layout)"><Layout><xsl:value-of select="translate(Self/Layout, '\', '/')" /></Layout></xsl:if>
        <xsl:if test="normalize-space(Self/MasterLayout)"><MasterLayout><xsl:value-of select="Self/MasterLayout" /></MasterLayout></xsl:if>
      </Self>
      <ComposedOf>
        <xsl:for-each select="Panels/Panel">
          <ContainedComponent>
            <Name><xsl:value-of select="Name" /></Name>
            <Type><xsl:choose><xsl:when test="contains(PanelType, 'Multiple')">Table</xsl:when><xsl:otherwise>Record</xsl:otherwise></xsl:choose></Type>
            <xsl:if test="@StyleName"><PanelStyle><xsl:value-of select="@StyleName" /></PanelStyle></xsl:if>
            <Table><xsl:value-of select="TableName" /></Table>
            <xsl:if test="contains(PanelType, 'Multiple')"><PassthroughAttributes><Attribute><Name>PageSize</Name><Value><xsl:value-of select="PageSize" /></Value></Attribute></PassthroughAttributes></xsl:if>
            <xsl:apply-templates select="*[local-name() = 'Querys'][*]" mode="component" />
          </ContainedComponent>
        </xsl:for-each>
        <xsl:if test="not(normalize-space(Self/Type)) or Self/Type = 'Page'">
          <ContainedComponent>
            <Name>PageTitle</Name>
            <Type>Literal</Type>
            <PassthroughAttributes><Attribute><Name>Text</Name><Value><xsl:choose><xsl:when test="normalize-space(Self/Title)"><xsl:value-of select="Self/Title" /></xsl:when><xsl:otherwise><xsl:value-of select="Self/Name" /></xsl:otherwise></xsl:choose></Value></Attribute></PassthroughAttributes>
          </ContainedComponent>
        </xsl:if>
        <xsl:for-each select="Panels/Panel[contains(PanelType, 'Multiple') and normalize-space(Pagination)]">
          <ContainedComponent>
            <Name><xsl:value-of select="Pagination" /></Name>
            <Type>Pagination</Type>
            <Layout><xsl:value-of select="PaginationLayout" /></Layout>
            <PassthroughAttributes><Attribute><Name>InternalUse:TableControl</Name><Value><xsl:value-of select="Name" /></Value></Attribute></PassthroughAttributes>
          </ContainedComponent>
        </xsl:for-each>
        <xsl:for-each select="Panels/Panel/Filters/Filter/*[self::Name or self::FromFilterName or self::ToFilterName][normalize-space()]">
          <ContainedComponent>
            <Name><xsl:value-of select="." /></Name>
            <Type><xsl:value-of select="../FilterType" /></Type>
            <Field><xsl:value-of select="../FieldName" /></Field>
            <Table><xsl:value-of select="../TableName" /></Table>
          </ContainedComponent>
        </xsl:for-each>
        <xsl:for-each select="Panels/Panel/SearchControls/Search[normalize-space(Name)]">
          <ContainedComponent>
            <Name><xsl:value-of select="Name" /></Name>
            <Type>SearchFilter</Type>
            <Table><xsl:value-of select="TableName" /></Table>
          </ContainedComponent>
        </xsl:for-each>
        <xsl:for-each select="Panels/Panel/SearchControls/Search[normalize-space(SearchForText)]">
          <ContainedComponent>
            <Name><xsl:value-of select="SearchForText" /></Name>
            <Type>Text</Type>
            <PassthroughAttributes><Attribute><Name>Text</Name><Value>Search</Value></Attribute></PassthroughAttributes>
          </ContainedComponent>
        </xsl:for-each>
        <xsl:for-each select="Panels/Panel/SearchControls/Search[normalize-space(SearchButtonName)]">
          <ContainedComponent>
            <Name><xsl:value-of select="SearchButtonName" /></Name>
            <Type>Button</Type>
            <Table><xsl:value-of select="TableName" /></Table>
            <PassthroughAttributes><Attribute><Name>Text</Name><Value>Search</Value></Attribute><Attribute><Name>CommandName</Name><Value>Search</Value></Attribute><Attribute><Name>InternalUse:TreatAs</Name><Value>FieldFilter</Value></Attribute></PassthroughAttributes>
          </ContainedComponent>
        </xsl:for-each>
        <xsl:for-each select="Panels/Panel/Buttons/Button[IsShown = 'true' and (ButtonActionType = 'NewButton' or ButtonActionType = 'RowDeleteButton')]">
          <ContainedComponent>
            <Name><xsl:value-of select="Name" /></Name>
            <Type>Button</Type>
            <Table><xsl:value-of select="TableName" /></Table>
            <PassthroughAttributes><Attribute><Name>Text</Name><Value><xsl:value-of select="substring-after(ToolTip, ':')" /></Value></Attribute><Attribute><Name>InternalUse:TableControl</Name><Value><xsl:value-of select="../../Name" /></Value></Attribute><xsl:if test="ButtonActionType = 'RowDeleteButton'"><Attribute><Name>ConfirmMessage</Name><Value>DeleteConfirm</Value></Attribute></xsl:if></PassthroughAttributes>
          </ContainedComponent>
        </xsl:for-each>
      </ComposedOf>
    </ComponentDefinition>
  </xsl:template>

  <!-- A panel's key to the panel it is on (Querys), in the component definition's namespace. -->
  <xsl:template match="*" mode="component">
    <xsl:element name="{local-name()}"><xsl:apply-templates mode="component" /></xsl:element>
  </xsl:template>
</xsl:stylesheet>
