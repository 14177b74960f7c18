<?xml version="1.0" encoding="utf-8"?>
<!-- Code Docs on a table, view or query node: the definition of the table (XMLDefinition) as a page listing its fields. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="yes"/>
  <xsl:template match="/XMLDefinition">
    <html>
      <head><title><xsl:value-of select="TableName"/></title></head>
      <body>
        <h2><xsl:value-of select="TableName"/></h2>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>Field</th><th>Type</th><th>Database type</th><th>Length</th><th>Key</th><th>Required</th></tr>
          <xsl:for-each select="ColumnDefinition/Column">
            <tr>
              <td><xsl:value-of select="columnName"/></td>
              <td><xsl:value-of select="columnType"/></td>
              <td><xsl:value-of select="columnDBType"/></td>
              <td><xsl:value-of select="columnLengthSet"/></td>
              <td><xsl:value-of select="columnPK"/></td>
              <td><xsl:value-of select="columnNotNull"/></td>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
