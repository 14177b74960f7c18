<?xml version="1.0" encoding="utf-8"?>
<!-- Page definition to layout definition (PageCreator: compiled at start, run for each new page; the result is read back as a LayoutDefinition).
     Plainest form: a layout definition with no layouts. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:template match="/">
    <LayoutDefinition />
  </xsl:template>
</xsl:stylesheet>
