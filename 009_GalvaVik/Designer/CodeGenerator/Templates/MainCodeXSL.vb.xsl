<?xml version="1.0" encoding="utf-8"?>
<!-- Component definition to Visual Basic code (XSLTGenerator: compiled once, run on a page's or user control's
     definition with gCodeType Page, UserControl, IUserControl, PageControls or UserControlControls). Plainest form: the
     code-behind class the markup's directive inherits (<namespace>.UI.<Self/Name>, '-' as '_', its Section 1 region (and a Section 2, as the code parser reads a code file) the code
     customizations go in) on the BaseClasses page or user control, its interface, and the controls class of each panel it is composed of
     (in <namespace>.UI.Controls.<class>, the namespace the markup registers), a plain panel. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="text" />
  <xsl:param name="gNamespace" />
  <xsl:param name="gCodeType" />
  <xsl:param name="gCommentPrefix" />
  <xsl:variable name="class" select="translate(/*/*[local-name() = 'Self']/*[local-name() = 'Name'], '-', '_')" />

  <xsl:template match="/">
    <xsl:choose>
      <xsl:when test="$gCodeType = 'Page'">
        <xsl:call-template name="class">
          <xsl:with-param name="base">BaseClasses.Web.UI.BasePage</xsl:with-param>
        </xsl:call-template>
      </xsl:when>
      <xsl:when test="$gCodeType = 'UserControl'">
        <xsl:call-template name="class">
          <xsl:with-param name="base">BaseClasses.Web.UI.BaseUserControl</xsl:with-param>
        </xsl:call-template>
      </xsl:when>
      <xsl:when test="$gCodeType = 'IUserControl'">
        <xsl:value-of select="concat($gCommentPrefix, ' Generated.&#10;Namespace ', $gNamespace, '.UI&#10;    Public Interface I', $class, '&#10;    End Interface&#10;End Namespace&#10;')" />
      </xsl:when>
      <xsl:when test="$gCodeType = 'PageControls' or $gCodeType = 'UserControlControls'">
        <xsl:if test="/*/*[local-name() = 'ComposedOf']/*">
          <xsl:value-of select="concat($gCommentPrefix, ' Generated.&#10;Namespace ', $gNamespace, '.UI.Controls.', $class, '&#10;')" />
          <xsl:for-each select="/*/*[local-name() = 'ComposedOf']/*/*[local-name() = 'Name']">
            <xsl:value-of select="concat('    Public Class ', ., '&#10;        Inherits System.Web.UI.WebControls.Panel&#10;    End Class&#10;')" />
          </xsl:for-each>
          <xsl:text>End Namespace&#10;</xsl:text>
        </xsl:if>
      </xsl:when>
    </xsl:choose>
  </xsl:template>

  <xsl:template name="class">
    <xsl:param name="base" />
    <xsl:value-of select="concat($gCommentPrefix, ' Generated; yours to change.&#10;Namespace ', $gNamespace, '.UI&#10;    Partial Public Class ', $class, '&#10;        Inherits ', $base, '&#10;#Region &quot;Section 1: Place your customizations here.&quot;&#10;#End Region&#10;#Region &quot;Section 2: Do not modify this section.&quot;&#10;#End Region&#10;    End Class&#10;End Namespace&#10;')" />
  </xsl:template>
</xsl:stylesheet>
