<?xml version="1.0" encoding="utf-8"?>
<!-- Layout definition to ASP.NET markup (ASPGenerator: compiled at start, run on a panel's layout definition with its
     ASPCodeGenFunctions as extension object urn:ASPCodeGenFunctions). Plainest form: the page's layout as the HTML
     layout block ImlComponent.CreateLayoutFile keeps, a table of its rows and cells between the layout's prolog and
     epilog (a master page's, or a page's that takes none, in a document whose head and form run at the server, as the
     theme and the controls need; a page on a master has its content in its prolog and epilog); where a cell places a
     panel (GEN:Panel NAME), the panel's control (GEN:Table of that name) is around the panel's layout, beside the rest of
     the cell, as a dropped panel control (GEN:TABLE, GEN:RECORD, GEN:PANEL) whose name a layout of the page has is around
     that layout; the GEN tags of each cell and of the control are turned into ASP.NET markup by ProcessGenTags, once. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:gen="urn:ASPCodeGenFunctions">
  <xsl:output method="text" />
  <xsl:template match="/">
    <xsl:variable name="page" select="(//Layout[1]/@Type = 'PageLayout' and not(normalize-space(//Layout[1]/Prolog))) or //Layout[1]/@Type = 'MasterPageLayout'" />
    <xsl:text>&lt;Layout Type="HTML"&gt;</xsl:text>
    <xsl:if test="$page">&lt;html&gt;&lt;head runat="server"&gt;&lt;title&gt;<xsl:value-of select="//Layout[1]/@Name" />&lt;/title&gt;&lt;/head&gt;&lt;body&gt;&lt;form id="Form1" runat="server"&gt;</xsl:if>
    <xsl:value-of select="//Layout[1]/Prolog" />
    <xsl:apply-templates select="//Layout[1]" />
    <xsl:value-of select="//Layout[1]/Epilog" />
    <xsl:if test="$page">&lt;/form&gt;&lt;/body&gt;&lt;/html&gt;</xsl:if>
    <xsl:text>&lt;/Layout&gt;</xsl:text>
  </xsl:template>

  <xsl:template match="Layout">
    <xsl:text>&#10;&lt;table&gt;</xsl:text>
    <xsl:for-each select="Row">
      <xsl:text>&#10;&lt;tr&gt;</xsl:text>
      <xsl:for-each select="Cell">
        <xsl:text>&lt;td&gt;</xsl:text>
        <xsl:call-template name="cell">
          <xsl:with-param name="value" select="string(Value)" />
        </xsl:call-template>
        <xsl:text>&lt;/td&gt;</xsl:text>
      </xsl:for-each>
      <xsl:text>&lt;/tr&gt;</xsl:text>
    </xsl:for-each>
    <xsl:text>&#10;&lt;/table&gt;&#10;</xsl:text>
  </xsl:template>

  <xsl:template name="cell">
    <xsl:param name="value" />
    <xsl:variable name="tag">
      <xsl:choose>
        <xsl:when test="contains($value, '&lt;GEN:Panel NAME=&quot;')">Panel</xsl:when>
        <xsl:when test="//Layout[@Name = substring-before(substring-after($value, '&lt;GEN:TABLE NAME=&quot;'), '&quot;')]">TABLE</xsl:when>
        <xsl:when test="//Layout[@Name = substring-before(substring-after($value, '&lt;GEN:RECORD NAME=&quot;'), '&quot;')]">RECORD</xsl:when>
        <xsl:when test="//Layout[@Name = substring-before(substring-after($value, '&lt;GEN:PANEL NAME=&quot;'), '&quot;')]">PANEL</xsl:when>
        <xsl:when test="//Layout[@Name = substring-before(substring-after($value, '&lt;GEN:Group NAME=&quot;'), '&quot;')][contains(., 'GEN:') and not(contains(., 'GEN:FIELDFILTER'))]">Group</xsl:when>
      </xsl:choose>
    </xsl:variable>
    <xsl:variable name="open" select="concat('&lt;GEN:', $tag, ' NAME=&quot;')" />
    <xsl:variable name="control" select="concat(substring('Table', 1, 5 * ($tag = 'Panel')), substring($tag, 1, 6 * ($tag != 'Panel')))" />
    <xsl:variable name="panel" select="substring-before(substring-after($value, $open), '&quot;')" />
    <xsl:choose>
      <xsl:when test="$panel != ''">
        <xsl:call-template name="cell">
          <xsl:with-param name="value" select="substring-before($value, $open)" />
        </xsl:call-template>
        <xsl:variable name="tags" select="gen:ProcessGenTags(concat('&lt;GEN:', $control, ' NAME=&quot;', $panel, '&quot;&gt;{LAYOUT}&lt;/GEN:', $control, '&gt;'))" />
        <xsl:value-of select="substring-before($tags, '{LAYOUT}')" />
        <xsl:apply-templates select="//Layout[@Name = $panel]" />
        <xsl:value-of select="substring-after($tags, '{LAYOUT}')" />
        <xsl:call-template name="cell">
          <xsl:with-param name="value" select="substring-after(substring-after($value, $open), '&gt;')" />
        </xsl:call-template>
      </xsl:when>
      <xsl:otherwise>
        <xsl:value-of select="gen:ProcessGenTags($value)" />
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
