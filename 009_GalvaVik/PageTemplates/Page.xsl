<?xml version="1.0" encoding="utf-8"?>
<!-- Page definition to component definition (PageCreator: compiled at start, run for each new page with gOutputType and gCheckSum).
     Plainest form: the page's component definition with no contained components. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns="http://www.galvavik.com/designer">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:param name="gOutputType" select="'CBF'" />
  <xsl:param name="gCheckSum" select="''" />
  <xsl:template match="/">
    <ComponentDefinition>
      <Generator>GalvaVik Designer</Generator>
    </ComponentDefinition>
  </xsl:template>
</xsl:stylesheet>
