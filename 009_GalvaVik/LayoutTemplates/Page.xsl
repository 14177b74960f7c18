<?xml version="1.0" encoding="utf-8"?>
<!-- Page definition to layout definition (PageCreator: compiled at start, run for each new page; the result is read back as a LayoutDefinition).
     Plainest form: the page's layout (PageLayout, named as the page; on a master page, its prolog and epilog the content
     of the master's one placeholder, PageSection) holds a row for each panel, whose cell places the panel
     (a GEN tag of its name); each panel's layout (PanelLayout) is one row of one empty cell, and a table panel's a second row
     placing its search and filter section (a GEN:Group of the panel's SearchGroupName), whose layout (SearchAndFilterSection,
     of the panel) is one row of one empty cell. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:template match="/PageDefinition">
    <LayoutDefinition>
      <Layout Name="{Self/Name}" Type="PageLayout" PanelControlName="{Self/Name}">
        <xsl:if test="normalize-space(Self/MasterLayout)">
          <Prolog>&lt;asp:Content ContentPlaceHolderID="PageSection" runat="server"&gt;</Prolog>
          <Epilog>&lt;/asp:Content&gt;</Epilog>
        </xsl:if>
        <xsl:for-each select="Panels/Panel">
          <Row>
            <Cell>
              <Value>&lt;GEN:Panel NAME="<xsl:value-of select="Name" />"/&gt;</Value>
            </Cell>
          </Row>
        </xsl:for-each>
      </Layout>
      <xsl:for-each select="Panels/Panel">
        <Layout Name="{Name}" Type="PanelLayout" PanelControlName="{Name}">
          <Row>
            <Cell />
          </Row>
          <xsl:if test="contains(PanelType, 'Multiple')">
            <Row>
              <Cell>
                <Value>&lt;GEN:Group NAME="<xsl:value-of select="SearchGroupName" />"/&gt;</Value>
              </Cell>
            </Row>
          </xsl:if>
        </Layout>
        <xsl:if test="contains(PanelType, 'Multiple')">
          <Layout Name="{SearchGroupName}" Type="SearchAndFilterSection" PanelControlName="{Name}">
            <Row>
              <Cell />
            </Row>
          </Layout>
        </xsl:if>
      </xsl:for-each>
    </LayoutDefinition>
  </xsl:template>
</xsl:stylesheet>
