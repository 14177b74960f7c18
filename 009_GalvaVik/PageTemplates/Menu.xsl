<?xml version="1.0" encoding="utf-8"?>
<!-- Menu transform (MenuTransform: compiled at start; run on Menu.xml with OutputType CBF or LAYOUTDEF, gCheckSum, gMenuType
     and the menu code generator under urn:MenuTransformCodeGen). Plainest form: the menu's component definition (of the designer's version, 11.1.0; a Menu named as the menu
     file, generated in Menu Panels, as the build asks of a component) with no contained components, and a layout definition with no layouts. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:cg="urn:MenuTransformCodeGen" exclude-result-prefixes="cg">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:param name="OutputType" select="'CBF'" />
  <xsl:param name="gCheckSum" select="''" />
  <xsl:param name="gMenuType" select="'Menu'" />
  <xsl:template match="/">
    <xsl:choose>
      <xsl:when test="$OutputType = 'LAYOUTDEF'">
        <LayoutDefinition />
      </xsl:when>
      <xsl:otherwise>
        <ComponentDefinition xmlns="http://www.galvavik.com/designer">
          <Generator>GalvaVik Designer</Generator>
          <Version>11.1.0</Version>
          <Self>
            <Type>Menu</Type>
            <Name><xsl:value-of select="cg:GetMenuName()" /></Name>
            <GenerateDirectory>Menu Panels</GenerateDirectory>
          </Self>
        </ComponentDefinition>
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
