<?xml version="1.0" encoding="utf-8"?>
<!-- Layout definition to ASP.NET markup (ASPGenerator: compiled at start, run on a panel's layout definition).
     Plainest form: the text the layout holds, as it stands. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="text" />
  <xsl:template match="/">
    <xsl:value-of select="." />
  </xsl:template>
</xsl:stylesheet>
