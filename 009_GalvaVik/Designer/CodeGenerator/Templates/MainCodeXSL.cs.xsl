<?xml version="1.0" encoding="utf-8"?>
<!-- Component definition to C# code (XSLTGenerator: compiled once, run on a page's or user control's definition with
     gCodeType Page, UserControl, IUserControl, PageControls or UserControlControls). Plainest form: the code-behind
     class the markup's directive inherits (<namespace>.UI.<Self/Name>, '-' as '_', after a Using region, its Section 1 region the code customizations go in and a Section 2, as the code parser reads a code file) on the BaseClasses page or user
     control, its interface, and the controls class of each panel it is composed of
     (in <namespace>.UI.Controls.<class>, the namespace the markup registers, after a Using region: in its Section 1 region,
     which a rebuild keeps with the methods customized there, on its base class Base<Name> in Section 2, which a rebuild
     rewrites, whose CreateWhereClause and RecordKey a customization overrides), a panel; a table's panel renders a table
     of the table's records (the table's class named by the naming policy the data access is built with; through BaseClasses' GetRecordList, a page of its Number of rows (PageSize, 10 when none is set) when the page binds a
     Pagination to it (InternalUse:TableControl), whose plain pager (the buttons, text boxes and labels CreatePaginationComponent names, in a user control of the
     pagination's name) goes to the first, previous, next or last page, to a page size typed, and shows the page, pages and items counted; else the first Number of rows (100 when none is set); of those
     the panel's query selects, in its order: its QueryDefinition as the designer writes it into a WhereClause, whose formulas
     are taken as constants, and its OrderBys, narrowed by the page's filters of its table: each FieldFilter a list of its
     field's values in the table its join reaches, which, chosen and posted with the Filter button, adds the join's
     ColumnJoinFilter and a ColumnValueFilter on that field; a range filter's From and To (its TextBox style, or its
     FromFilter and ToFilter names, which is all the saved page keeps of them) a text input each, whose value adds a
     ColumnValueFilter on the field, at least the From and at most the To; a field value on the table's panel outside its
     rows, which the designer treats as a filter (InternalUse:TreatAs FieldFilter, as it does a field label there, which is
     no filter), the markup's own control, whose value adds a ColumnValueFilter on its field) before its contents (the
     filters and button),
     and gives each Literal of the page that looks up a query of its table (the sums and counts wizard's LOOKUP of its data
     source) the query's operation over the rows listed, through BaseClasses' GetColumnStatistics with the same filters (a
     query of a table no table panel lists: over all its rows, by the first panel, as the charts); a record's panel a
     table of its record's fields, each column's name and value, of the record whose key the page's address gives under
     the table's name (as the designer's links to a record page give it; no key, as on an add page, or a table without
     one: no values), and gives each field value of its table in the layout (Literal, Label, Text Box...) its record's
     value (BaseClasses' GetString). The first of these panels gives each chart of the page (the charts wizard's asp:chart)
     a point per row of the data source its DataSourceName names (its table's index select or cluster, its aggregate
     and its Top count), computed by BaseClasses' DataSource, in the order the wizard's preview shows them (the query's
     ascending order by the aggregate, reversed unless the chart shows the largest first; a cluster's reversed for a Bar
     chart). The record panel of an Add or Edit record page (PanelStyle AddRec_DTB_Parent, EditRec_DTB_Parent)
     gives each field an input (the Edit page's filled with its record's values; read-only columns disabled; as many
     columns wide as the field's visible width, the Text box columns of the Databases view, or 25 without one) and a Save
     button: the new or read record takes the inputs through BaseClasses (SetString, IsValidValue) and is saved in a
     transaction, then the page goes on to the table's Show Table page (named so too); a value BaseClasses refuses shows its message
     and nothing is saved. A column Exclude from page leaves out (ShouldExcludeFromUI) is on none of these panels, and a value
     shows in its column's display format. The Add or Edit panel takes a field value of its table placed on it (a text box) as its
     column's input, and draws its charts. A table's panel also narrows its rows by each SearchFilter's text, orders them first
     by an OrderSort's choice, lists none before a post when HideDataUntilSearched is True, gives each FieldStatistic of its table
     the sum of its field (over the page shown, or every row selected), and, in a record panel it has a key to (its Querys),
     lists only the rows related to that record. A page whose definition requires a sign-in (Self/LoginRequired, the roles the security wizard
     gives it) is authorized on load (BaseClasses' BasePage.Authorize sends a visitor not signed in to the sign-in page), and
     each page binds before it renders (DataBind: the markup's data-binding expressions, such as a number's increment and
     decrement buttons), in the Section 1 region, which a rebuild merges into an existing code-behind. A table's panel ends each row with links to
     its table's Show and Edit record pages (in the table's folder, named for the table as the page types name them,
     whatever the page holding the panel is called), where they are, giving the record's key under the table's name in
     BaseClasses' key form (PrimaryKey.FormatValue; with the application's URLParametersEncrypted, encrypted by
     BaseClasses' Crypto with its URLEncryptionKey), which the record panels read back (the address not validated: a key
     of more than one column has the XML form, which ASP.NET's request validation refuses; the record page, in its
     Section 1 region, reads the address for a post back only on a post); the New button the page definition binds to it
     (InternalUse:TableControl) is a link to the table's Add page, and its row Delete a button in each row that posts the
     row's key back once the browser's confirmation (its ConfirmMessage, looked up in the application's resources) is answered: deleted through BaseClasses, or its message shown. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:cg="urn:XSLTCodeGenFunctions">
  <xsl:output method="text" />
  <xsl:param name="gAppName" />
  <xsl:param name="gNamespace" />
  <xsl:param name="gCodeType" />
  <xsl:param name="gCommentPrefix" />
  <xsl:variable name="page" select="string(/*/*[local-name() = 'Self']/*[local-name() = 'Name'])" />
  <xsl:variable name="class" select="translate($page, '-', '_')" />
  <xsl:variable name="definition" select="concat(/*/*[local-name() = 'Self']/*[local-name() = 'GenerateDirectory'], '/', /*/*[local-name() = 'Self']/*[local-name() = 'Name'], '.xml')" />

  <xsl:template match="/">
    <xsl:choose>
      <xsl:when test="$gCodeType = 'Page'">
        <xsl:call-template name="class">
          <xsl:with-param name="base">BaseClasses.Web.UI.BasePage</xsl:with-param>
          <xsl:with-param name="roles" select="string(/*/*[local-name() = 'Self']/*[local-name() = 'LoginRequired'])" />
          <xsl:with-param name="keyed" select="/*/*[local-name() = 'ComposedOf']/*[*[local-name() = 'Type'] = 'Record' and *[local-name() = 'PanelStyle'] != 'AddRec_DTB_Parent']" />
        </xsl:call-template>
      </xsl:when>
      <xsl:when test="$gCodeType = 'UserControl'">
        <xsl:call-template name="class">
          <xsl:with-param name="base">BaseClasses.Web.UI.BaseUserControl</xsl:with-param>
        </xsl:call-template>
      </xsl:when>
      <xsl:when test="$gCodeType = 'IUserControl'">
        <xsl:value-of select="concat($gCommentPrefix, ' Generated.&#10;namespace ', $gNamespace, '.UI&#10;{&#10;    public interface I', $class, '&#10;    {&#10;    }&#10;}&#10;')" />
      </xsl:when>
      <xsl:when test="$gCodeType = 'PageControls' or $gCodeType = 'UserControlControls'">
        <xsl:if test="/*/*[local-name() = 'ComposedOf']/*">
          <xsl:value-of select="concat($gCommentPrefix, ' Generated.&#10;#region &quot;Using statements&quot;&#10;using System;&#10;#endregion&#10;namespace ', $gNamespace, '.UI.Controls.', $class, '&#10;{&#10;    using BaseClasses.Data;&#10;&#10;#region &quot;Section 1: Place your customizations here.&quot;&#10;')" />
          <xsl:for-each select="/*/*[local-name() = 'ComposedOf']/*">
            <xsl:value-of select="concat('    public class ', *[local-name() = 'Name'], ' : Base', *[local-name() = 'Name'], '&#10;    {&#10;    }&#10;')" />
          </xsl:for-each>
          <xsl:text>#endregion&#10;#region "Section 2: Do not modify this section."&#10;</xsl:text>
          <xsl:for-each select="/*/*[local-name() = 'ComposedOf']/*">
            <xsl:variable name="edits" select="*[local-name() = 'PanelStyle'] = 'AddRec_DTB_Parent' or *[local-name() = 'PanelStyle'] = 'EditRec_DTB_Parent'" />
            <xsl:value-of select="concat('    public class Base', *[local-name() = 'Name'], ' : System.Web.UI.WebControls.Panel')" />
            <xsl:if test="$edits">, System.Web.UI.INamingContainer</xsl:if>
            <xsl:text>&#10;    {&#10;</xsl:text>
            <xsl:if test="*[local-name() = 'Type'] = 'Record'">
              <xsl:value-of select="concat('        protected internal virtual string RecordKey()&#10;        {&#10;',
                '            string id = this.Page.Request.Unvalidated.QueryString[&quot;', *[local-name() = 'Table'], '&quot;];&#10;',
                '            return id != null &amp;&amp; BaseClasses.Configuration.ApplicationSettings.Current.URLParametersEncrypted ? new BaseClasses.Utils.Crypto().Decrypt(id, BaseClasses.Configuration.ApplicationSettings.Current.URLEncryptionKey, false) : id;&#10;        }&#10;&#10;')" />
            </xsl:if>
            <xsl:if test="*[local-name() = 'Type'] = 'Table'">
              <xsl:variable name="table" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'Table']))" />
              <xsl:variable name="filters" select="../*[(*[local-name() = 'Type'] = 'FieldFilter' or (*[local-name() = 'Type'] = 'FieldValue' and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TreatAs']/*[local-name() = 'Value'] = 'FieldFilter')) and (*[local-name() = 'Table'] | *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:Table']/*[local-name() = 'Value']) = current()/*[local-name() = 'Table']]" />
              <xsl:variable name="searches" select="../*[*[local-name() = 'Type'] = 'SearchFilter' and *[local-name() = 'Table'] = current()/*[local-name() = 'Table']]" />
              <xsl:variable name="sorts" select="../*[*[local-name() = 'Type'] = 'OrderSort' and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:Table']/*[local-name() = 'Value'] = current()/*[local-name() = 'Table']]" />
              <xsl:variable name="goes" select="../*[*[local-name() = 'Type'] = 'Button' and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TreatAs']/*[local-name() = 'Value'] = 'FieldFilter' and *[local-name() = 'Table'] = current()/*[local-name() = 'Table'] and *[local-name() = 'Name'] != 'FilterButton']" />
              <xsl:variable name="where">
                <xsl:choose>
                  <xsl:when test="*[local-name() = 'QueryDefinition']"><xsl:value-of select="cg:GetQueryDefinitionCode($definition, *[local-name() = 'Name'])" /></xsl:when>
                  <xsl:when test="../*[*[local-name() = 'Type'] = 'Record' and *[local-name() = 'Name'] = current()/*[local-name() = 'Querys']/*/*[local-name() = 'RightQueryContent']/*[local-name() = 'Prefix']]"><xsl:call-template name="related" /></xsl:when>
                  <xsl:otherwise>return null;&#10;</xsl:otherwise>
                </xsl:choose>
              </xsl:variable>
              <xsl:value-of select="concat('        protected virtual BaseClasses.Data.WhereClause CreateWhereClause()&#10;        {&#10;            ',
                $where, '        }&#10;&#10;',
                '        protected string EvaluateFormula(string formula, bool format)&#10;        {&#10;',
                '            formula = formula.Trim();&#10;',
                '            if (formula.Length &gt; 1 &amp;&amp; formula.StartsWith(&quot;\&quot;&quot;) &amp;&amp; formula.EndsWith(&quot;\&quot;&quot;))&#10;',
                '                return formula.Substring(1, formula.Length - 2).Replace(&quot;\&quot;\&quot;&quot;, &quot;\&quot;&quot;);&#10;',
                '            return formula;&#10;        }&#10;&#10;',
                '        private string Link(string page, string text, BaseClasses.Data.BaseRecord record)&#10;        {&#10;',
                '            BaseClasses.IPrimaryKeyRecord keyed = record as BaseClasses.IPrimaryKeyRecord;&#10;',
                '            if (keyed == null || !System.IO.File.Exists(this.Page.Server.MapPath(page)))&#10;                return &quot;&quot;;&#10;',
                '            string id = ', $table, '.Instance.TableDefinition.PrimaryKey.FormatValue(keyed.GetID());&#10;',
                '            id = BaseClasses.Configuration.ApplicationSettings.Current.URLParametersEncrypted ? new BaseClasses.Utils.Crypto().Encrypt(id, BaseClasses.Configuration.ApplicationSettings.Current.URLEncryptionKey, true) : System.Web.HttpUtility.UrlEncode(id);&#10;',
                '            return &quot;&lt;td&gt;&lt;a href=\&quot;&quot; + page + &quot;?', *[local-name() = 'Table'], '=&quot; + id + &quot;\&quot;&gt;&quot; + text + &quot;&lt;/a&gt;&lt;/td&gt;&quot;;&#10;        }&#10;&#10;')" />
              <!-- The panel's New (a link to its table's Add page) and its rows' Delete (a post back of the row's key, asked first in the browser with its ConfirmMessage; deleted through BaseClasses in a transaction, or BaseClasses' message shown). -->
              <xsl:variable name="buttons" select="../*[*[local-name() = 'Type'] = 'Button' and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TableControl']/*[local-name() = 'Value'] = current()/*[local-name() = 'Name']]" />
              <xsl:variable name="delete" select="$buttons/*[local-name() = 'PassthroughAttributes'][*[*[local-name() = 'Name'] = 'ConfirmMessage']]" />
              <xsl:if test="$buttons">
                <xsl:text>        protected override void OnPreRender(System.EventArgs e)&#10;        {&#10;            base.OnPreRender(e);&#10;</xsl:text>
                <xsl:for-each select="$buttons/*[local-name() = 'PassthroughAttributes'][not(*[*[local-name() = 'Name'] = 'ConfirmMessage'])]">
                  <xsl:value-of select="concat('            this.Controls.Add(new System.Web.UI.LiteralControl(&quot;&lt;a href=\&quot;&quot; + this.ResolveUrl(&quot;', cg:GetTablePageURL(../*[local-name() = 'Table'], 'Add{SEP}{TABLE_NAME}'), '&quot;) + &quot;\&quot;&gt;', *[*[local-name() = 'Name'] = 'Text']/*[local-name() = 'Value'], '&lt;/a&gt;&quot;));&#10;')" />
                </xsl:for-each>
                <xsl:for-each select="$delete">
                  <xsl:value-of select="concat('            this.Page.ClientScript.GetPostBackEventReference(this, &quot;&quot;);&#10;',
                    '            if (this.Page.Request.Form[&quot;__EVENTTARGET&quot;] != this.UniqueID)&#10;                return;&#10;',
                    '            BaseClasses.Utils.DbUtils.StartTransaction();&#10;            try&#10;            {&#10;',
                    '                (', $table, '.Instance as BaseClasses.IPrimaryKeyTable).DeleteRecordData(BaseClasses.Data.PrimaryKey.ToPrimaryKey(System.Web.HttpUtility.UrlDecode(this.Page.Request.Form[&quot;__EVENTARGUMENT&quot;]), ', $table, '.Instance.TableDefinition));&#10;',
                    '                BaseClasses.Utils.DbUtils.CommitTransaction();&#10;            }&#10;',
                    '            catch (System.Exception ex)&#10;            {&#10;',
                    '                BaseClasses.Utils.DbUtils.RollBackTransaction();&#10;',
                    '                this.Controls.Add(new System.Web.UI.LiteralControl(System.Web.HttpUtility.HtmlEncode(ex.Message)));&#10;            }&#10;',
                    '            finally&#10;            {&#10;                BaseClasses.Utils.DbUtils.EndTransaction();&#10;            }&#10;')" />
                </xsl:for-each>
                <xsl:text>        }&#10;&#10;</xsl:text>
              </xsl:if>
              <xsl:for-each select="$delete">
                <xsl:value-of select="concat('        private string Delete(BaseClasses.Data.BaseRecord record)&#10;        {&#10;',
                  '            BaseClasses.IPrimaryKeyRecord keyed = record as BaseClasses.IPrimaryKeyRecord;&#10;',
                  '            if (keyed == null)&#10;                return &quot;&quot;;&#10;',
                  '            string script = &quot;if (confirm(\u0027&quot; + System.Web.HttpUtility.JavaScriptStringEncode(BaseClasses.Resources.AppResources.GetResourceValue(&quot;', *[*[local-name() = 'Name'] = 'ConfirmMessage']/*[local-name() = 'Value'], '&quot;, &quot;', $gAppName, '&quot;)) + &quot;\u0027)) &quot; + this.Page.ClientScript.GetPostBackEventReference(this, System.Web.HttpUtility.UrlEncode(', $table, '.Instance.TableDefinition.PrimaryKey.FormatValue(keyed.GetID())));&#10;',
                  '            return &quot;&lt;td&gt;&lt;button type=\&quot;button\&quot; onclick=\&quot;&quot; + System.Web.HttpUtility.HtmlAttributeEncode(script) + &quot;\&quot;&gt;', *[*[local-name() = 'Name'] = 'Text']/*[local-name() = 'Value'], '&lt;/button&gt;&lt;/td&gt;&quot;;&#10;        }&#10;&#10;')" />
              </xsl:for-each>
              <xsl:variable name="pager" select="string(../*[*[local-name() = 'Type'] = 'Pagination' and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TableControl']/*[local-name() = 'Value'] = current()/*[local-name() = 'Name']]/*[local-name() = 'Name'])" />
              <xsl:variable name="typed" select="number(concat('0', *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'PageSize']/*[local-name() = 'Value']))" />
              <xsl:variable name="size">
                <xsl:choose>
                  <xsl:when test="$typed &gt;= 1"><xsl:value-of select="$typed" /></xsl:when>
                  <xsl:otherwise>10</xsl:otherwise>
                </xsl:choose>
              </xsl:variable>
              <xsl:if test="$pager != ''">
                <xsl:value-of select="concat('        private System.Web.UI.WebControls.Button FirstPage = new System.Web.UI.WebControls.Button(), PreviousPage = new System.Web.UI.WebControls.Button(), NextPage = new System.Web.UI.WebControls.Button(), LastPage = new System.Web.UI.WebControls.Button(), PageSizeButton = new System.Web.UI.WebControls.Button();&#10;',
                  '        private System.Web.UI.WebControls.TextBox CurrentPage = new System.Web.UI.WebControls.TextBox(), PageSize = new System.Web.UI.WebControls.TextBox();&#10;',
                  '        private System.Web.UI.WebControls.Label TotalPages = new System.Web.UI.WebControls.Label(), TotalItems = new System.Web.UI.WebControls.Label();&#10;',
                  '        private string command = &quot;&quot;;&#10;&#10;',
                  '        protected override void OnLoad(System.EventArgs e)&#10;        {&#10;            base.OnLoad(e);&#10;',
                  '            System.Web.UI.Control pager = new System.Web.UI.UserControl();&#10;',
                  '            pager.ID = &quot;', $pager, '&quot;;&#10;            this.Controls.Add(pager);&#10;',
                  '            System.Web.UI.WebControls.Panel panel = new System.Web.UI.WebControls.Panel();&#10;',
                  '            panel.DefaultButton = &quot;PageSizeButton&quot;;&#10;            pager.Controls.Add(panel);&#10;            pager = panel;&#10;',
                  '            this.Pager(pager, &quot;&quot;, this.FirstPage, &quot;FirstPage&quot;, &quot;&lt;&lt;&quot;);&#10;',
                  '            this.Pager(pager, &quot; &quot;, this.PreviousPage, &quot;PreviousPage&quot;, &quot;&lt;&quot;);&#10;',
                  '            this.Pager(pager, &quot; Page &quot;, this.CurrentPage, &quot;CurrentPage&quot;, null);&#10;',
                  '            this.Pager(pager, &quot; of &quot;, this.TotalPages, &quot;TotalPages&quot;, null);&#10;',
                  '            this.Pager(pager, &quot; &quot;, this.NextPage, &quot;NextPage&quot;, &quot;&gt;&quot;);&#10;',
                  '            this.Pager(pager, &quot; &quot;, this.LastPage, &quot;LastPage&quot;, &quot;&gt;&gt;&quot;);&#10;',
                  '            this.Pager(pager, &quot; Page size &quot;, this.PageSize, &quot;PageSize&quot;, null);&#10;',
                  '            this.Pager(pager, &quot; &quot;, this.PageSizeButton, &quot;PageSizeButton&quot;, &quot;Go&quot;);&#10;',
                  '            this.Pager(pager, &quot; Total items &quot;, this.TotalItems, &quot;TotalItems&quot;, null);&#10;        }&#10;&#10;',
                  '        private void Pager(System.Web.UI.Control pager, string text, System.Web.UI.WebControls.WebControl control, string id, string caption)&#10;        {&#10;',
                  '            pager.Controls.Add(new System.Web.UI.LiteralControl(text));&#10;',
                  '            control.ID = id;&#10;            pager.Controls.Add(control);&#10;',
                  '            System.Web.UI.WebControls.TextBox box = control as System.Web.UI.WebControls.TextBox;&#10;',
                  '            if (box != null)&#10;                box.MaxLength = box.Columns = 3;&#10;',
                  '            System.Web.UI.WebControls.Button button = control as System.Web.UI.WebControls.Button;&#10;',
                  '            if (button == null)&#10;                return;&#10;',
                  '            button.Text = caption;&#10;            button.CausesValidation = false;&#10;',
                  '            button.CommandName = id == &quot;PageSizeButton&quot; ? &quot;PageSize&quot; : id;&#10;',
                  '            button.Command += (sender, e) =&gt; this.command = e.CommandName;&#10;        }&#10;&#10;')" />
              </xsl:if>
              <xsl:if test="$filters | $searches | $sorts | $goes">
                <xsl:for-each select="$searches | $sorts">
                  <xsl:value-of select="concat('        private System.Web.UI.WebControls.', substring('TextBox', 1, 7 * (*[local-name() = 'Type'] = 'SearchFilter')), substring('DropDownList', 1, 12 * (*[local-name() = 'Type'] = 'OrderSort')), ' ', *[local-name() = 'Name'], ';&#10;')" />
                </xsl:for-each>
                <xsl:for-each select="$filters">
                  <xsl:variable name="passthrough" select="*[local-name() = 'PassthroughAttributes']/*" />
                  <xsl:variable name="range" select="substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 9) = 'FromFilter' or substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 7) = 'ToFilter'" />
                  <xsl:variable name="style" select="concat(string(*[local-name() = 'FieldDisplayStyle'] | $passthrough[*[local-name() = 'Name'] = 'FieldDisplayStyle']/*[local-name() = 'Value']), substring('TextBox', 1, 7 * $range))" />
                  <xsl:variable name="field" select="string(*[local-name() = 'Field'] | $passthrough[*[local-name() = 'Name'] = 'Field']/*[local-name() = 'Value'])" />
                  <xsl:variable name="control">
                    <xsl:choose>
                      <xsl:when test="starts-with($style, 'TextBox')">System.Web.UI.WebControls.TextBox</xsl:when>
                      <xsl:otherwise>System.Web.UI.WebControls.DropDownList</xsl:otherwise>
                    </xsl:choose>
                  </xsl:variable>
                  <xsl:choose>
                    <xsl:when test="$passthrough[*[local-name() = 'Name'] = 'InternalUse:TreatAs']/*[local-name() = 'Value'] = 'FieldFilter'">
                      <xsl:variable name="kind" select="concat(substring('System.Web.UI.ITextControl', 1, 26 * (*[local-name() = 'Type'] = 'FieldValue')), substring($control, 1, 100 * (*[local-name() = 'Type'] = 'FieldFilter')))" />
                      <xsl:value-of select="concat('        private ', $kind, ' ', *[local-name() = 'Name'], '&#10;        {&#10;            get { return (', $kind, ')this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;); }&#10;        }&#10;')" />
                    </xsl:when>
                    <xsl:otherwise><xsl:value-of select="concat('        private ', $control, ' ', *[local-name() = 'Name'], ' = new ', $control, '();&#10;')" /></xsl:otherwise>
                  </xsl:choose>
                </xsl:for-each>
                <xsl:text>&#10;        protected override void OnInit(System.EventArgs e)&#10;        {&#10;            base.OnInit(e);&#10;</xsl:text>
                <xsl:for-each select="$filters[*[local-name() = 'Type'] = 'FieldFilter']">
                  <xsl:variable name="own" select="not(*[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TreatAs']/*[local-name() = 'Value'] = 'FieldFilter')" />
                  <xsl:variable name="passthrough" select="*[local-name() = 'PassthroughAttributes']/*" />
                  <xsl:variable name="range" select="substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 9) = 'FromFilter' or substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 7) = 'ToFilter'" />
                  <xsl:variable name="style" select="concat(string(*[local-name() = 'FieldDisplayStyle'] | $passthrough[*[local-name() = 'Name'] = 'FieldDisplayStyle']/*[local-name() = 'Value']), substring('TextBox', 1, 7 * $range))" />
                  <xsl:variable name="field" select="string(*[local-name() = 'Field'] | $passthrough[*[local-name() = 'Name'] = 'Field']/*[local-name() = 'Value'])" />
                  <xsl:variable name="joined" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'ControlsToFilter']/*/*[local-name() = 'JoinList']/*[local-name() = 'TableToJoin'] | *[local-name() = 'Table'][not(../*[local-name() = 'ControlsToFilter']/*/*[local-name() = 'JoinList']/*[local-name() = 'TableToJoin'])]))" />
                  <xsl:if test="$own"><xsl:value-of select="concat('            this.', *[local-name() = 'Name'], '.ID = &quot;', *[local-name() = 'Name'], '&quot;;&#10;')" /></xsl:if>
                  <xsl:if test="not(starts-with($style, 'TextBox'))">
                  <xsl:value-of select="concat('            this.', *[local-name() = 'Name'], '.Items.Add(&quot;&quot;);&#10;',
                    '            foreach (BaseClasses.Data.BaseRecord record in ', $joined, '.Instance.GetRecordList(null, null, null, null, 0, 1000))&#10;            {&#10;',
                    '                string value = record.GetString(', $joined, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', $field, '&quot;));&#10;',
                    '                if (this.', *[local-name() = 'Name'], '.Items.FindByValue(value) == null)&#10;',
                    '                    this.', *[local-name() = 'Name'], '.Items.Add(value);&#10;            }&#10;')" />
                  </xsl:if>
                  <xsl:if test="$own">
                  <xsl:value-of select="concat('            this.Controls.Add(new System.Web.UI.LiteralControl(System.Web.HttpUtility.HtmlEncode(', $joined, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', $field, '&quot;).Name) + &quot; &quot;));&#10;',
                    '            this.Controls.Add(this.', *[local-name() = 'Name'], ');&#10;')" />
                  </xsl:if>
                </xsl:for-each>
                <xsl:for-each select="$searches | $sorts">
                  <xsl:variable name="kind" select="concat('System.Web.UI.WebControls.', substring('TextBox', 1, 7 * (*[local-name() = 'Type'] = 'SearchFilter')), substring('DropDownList', 1, 12 * (*[local-name() = 'Type'] = 'OrderSort')))" />
                  <xsl:value-of select="concat('            this.', *[local-name() = 'Name'], ' = this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;) as ', $kind, ';&#10;',
                    '            if (this.', *[local-name() = 'Name'], ' == null)&#10;            {&#10;',
                    '                this.', *[local-name() = 'Name'], ' = new ', $kind, '();&#10;',
                    '                this.', *[local-name() = 'Name'], '.ID = &quot;', *[local-name() = 'Name'], '&quot;;&#10;                this.Controls.Add(this.', *[local-name() = 'Name'], ');&#10;            }&#10;')" />
                  <xsl:for-each select="*[local-name() = 'SpecifiedItems']/*">
                    <xsl:value-of select="concat('            this.', ../../*[local-name() = 'Name'], '.Items.Add(@&quot;', *[local-name() = 'Name'], '&quot;);&#10;')" />
                  </xsl:for-each>
                </xsl:for-each>
                <xsl:for-each select="$goes">
                  <xsl:value-of select="concat('            if (this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;) == null)&#10;                this.Controls.Add(new System.Web.UI.WebControls.Button { ID = &quot;', *[local-name() = 'Name'], '&quot;, Text = &quot;Go&quot; });&#10;')" />
                </xsl:for-each>
                <xsl:text>            System.Web.UI.WebControls.Button button = new System.Web.UI.WebControls.Button();&#10;            button.ID = "FilterButton";&#10;            button.Text = "Filter";&#10;            this.Controls.Add(button);&#10;        }&#10;&#10;</xsl:text>
              </xsl:if>
              <!-- An Edit Table panel (EditTable) lists each row as the Edit page's inputs, the row's key beside them; its Save
                   writes the rows changed in a transaction before the page is listed (a value refused: its message, nothing saved). -->
              <xsl:variable name="editing" select="*[local-name() = 'PanelStyle'] = 'EditTable'" />
              <xsl:if test="$editing">
                <xsl:call-template name="columns">
                  <xsl:with-param name="table" select="$table" />
                </xsl:call-template>
                <xsl:value-of select="concat('        private int rows = -1;&#10;        private BaseClasses.Data.BaseRecord last;&#10;        private string message = &quot;&quot;;&#10;&#10;',
                  '        private string Input(BaseClasses.Data.BaseColumn column, BaseClasses.Data.BaseRecord record)&#10;        {&#10;',
                  '            string key = &quot;&quot;;&#10;            BaseClasses.IPrimaryKeyRecord keyed = record as BaseClasses.IPrimaryKeyRecord;&#10;',
                  '            if (record != this.last)&#10;            {&#10;                this.last = record;&#10;                this.rows++;&#10;',
                  '                if (keyed != null)&#10;',
                  '                    key = &quot;&lt;input type=\&quot;hidden\&quot; name=\&quot;&quot; + this.UniqueID + &quot;$Key&quot; + this.rows + &quot;\&quot; value=\&quot;&quot; + System.Web.HttpUtility.UrlEncode(', $table, '.Instance.TableDefinition.PrimaryKey.FormatValue(keyed.GetID())) + &quot;\&quot; /&gt;&quot;;&#10;            }&#10;',
                  '            return key + &quot;&lt;input type=\&quot;text\&quot; name=\&quot;&quot; + this.UniqueID + &quot;$Row&quot; + this.rows + &quot;$&quot; + column.InternalName + &quot;\&quot; size=\&quot;&quot; + this.Columns(column) + &quot;\&quot; value=\&quot;&quot; + System.Web.HttpUtility.HtmlAttributeEncode(record.GetString(column)) + &quot;\&quot;&quot; + (column.IsValuesReadOnly ? &quot; disabled=\&quot;disabled\&quot;&quot; : &quot;&quot;) + &quot; /&gt;&quot;;&#10;        }&#10;&#10;',
                  '        protected override void OnPreRender(System.EventArgs e)&#10;        {&#10;            base.OnPreRender(e);&#10;',
                  '            if (this.Page.Request.Form[this.UniqueID + &quot;$Save&quot;] == null)&#10;                return;&#10;',
                  '            BaseClasses.Utils.DbUtils.StartTransaction();&#10;            try&#10;            {&#10;',
                  '                for (int row = 0; this.Page.Request.Form[this.UniqueID + &quot;$Key&quot; + row] != null; row++)&#10;                {&#10;',
                  '                    BaseClasses.IRecord record = ((BaseClasses.IPrimaryKeyTable)', $table, '.Instance).GetRecordData(System.Web.HttpUtility.UrlDecode(this.Page.Request.Form[this.UniqueID + &quot;$Key&quot; + row]), true);&#10;',
                  '                    bool changed = false;&#10;',
                  '                    foreach (BaseClasses.Data.BaseColumn column in ', cg:GetColumnsShown(*[local-name() = 'Table'], $table), ')&#10;                    {&#10;',
                  '                        string value = this.Page.Request.Form[this.UniqueID + &quot;$Row&quot; + row + &quot;$&quot; + column.InternalName];&#10;',
                  '                        if (column.IsValuesReadOnly || value == null || value == record.GetString(column))&#10;                            continue;&#10;',
                  '                        record.SetString(value, column);&#10;',
                  '                        if (!column.IsValidValue(record.GetValue(column)))&#10;',
                  '                            throw new System.Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(column));&#10;',
                  '                        changed = true;&#10;                    }&#10;',
                  '                    if (changed)&#10;                        record.Save();&#10;                }&#10;',
                  '                BaseClasses.Utils.DbUtils.CommitTransaction();&#10;            }&#10;',
                  '            catch (System.Exception ex)&#10;            {&#10;',
                  '                BaseClasses.Utils.DbUtils.RollBackTransaction();&#10;                this.message = ex.Message;&#10;            }&#10;',
                  '            finally&#10;            {&#10;                BaseClasses.Utils.DbUtils.EndTransaction();&#10;            }&#10;        }&#10;&#10;')" />
              </xsl:if>
              <xsl:value-of select="concat('        protected override void RenderContents(System.Web.UI.HtmlTextWriter writer)&#10;        {&#10;',
                '            BaseClasses.Data.WhereClause whereClause = this.CreateWhereClause();&#10;',
                '            BaseClasses.Data.BaseFilter join = null;&#10;',
                '            BaseClasses.Data.BaseFilter filter = whereClause == null ? null : whereClause.GetFilter();&#10;')" />
              <xsl:if test="*[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'HideDataUntilSearched']/*[local-name() = 'Value'] = 'True'">
                <xsl:text>            if (!this.Page.IsPostBack)&#10;                whereClause = new BaseClasses.Data.WhereClause { RunQuery = false };&#10;</xsl:text>
              </xsl:if>
              <xsl:for-each select="$searches">
                <xsl:value-of select="concat('            if (this.', *[local-name() = 'Name'], '.Text != &quot;&quot;)&#10;            {&#10;',
                  '                BaseClasses.Data.SearchFilter search = new BaseClasses.Data.SearchFilter();&#10;',
                  '                foreach (BaseClasses.Data.BaseColumn column in ', $table, '.Instance.TableDefinition.ColumnList)&#10;',
                  '                    if (!(column is BaseClasses.Data.ClobColumn) &amp;&amp; !(column is BaseClasses.Data.DateColumn))&#10;                        search.AddColumn(column);&#10;',
                  '                search.AddSearchStr(this.', *[local-name() = 'Name'], '.Text);&#10;',
                  '                filter = BaseClasses.Data.BaseFilter.CombineFilters(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, filter, search);&#10;            }&#10;')" />
              </xsl:for-each>
              <!-- The Selected filters of the panel's table (a Selection as a filter): unchecked, or its Show All option chosen, lists the rows without the column filters posted. -->
              <xsl:variable name="shows" select="../*[*[local-name() = 'Type'] = 'Selection' and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TreatAs']/*[local-name() = 'Value'] = 'FieldFilter' and *[local-name() = 'Table'] = current()/*[local-name() = 'Table']]" />
              <xsl:if test="$shows"><xsl:text>            BaseClasses.Data.BaseFilter all = filter;&#10;</xsl:text></xsl:if>
              <xsl:for-each select="$filters">
                <xsl:variable name="passthrough" select="*[local-name() = 'PassthroughAttributes']/*" />
                <xsl:variable name="range" select="substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 9) = 'FromFilter' or substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 7) = 'ToFilter'" />
                  <xsl:variable name="style" select="concat(string(*[local-name() = 'FieldDisplayStyle'] | $passthrough[*[local-name() = 'Name'] = 'FieldDisplayStyle']/*[local-name() = 'Value']), substring('TextBox', 1, 7 * $range))" />
                  <xsl:variable name="field" select="string(*[local-name() = 'Field'] | $passthrough[*[local-name() = 'Name'] = 'Field']/*[local-name() = 'Value'])" />
                <xsl:variable name="step" select="*[local-name() = 'ControlsToFilter']/*/*[local-name() = 'JoinList']/*[local-name() = 'Join'][1]" />
                <xsl:variable name="joined" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'ControlsToFilter']/*/*[local-name() = 'JoinList']/*[local-name() = 'TableToJoin'] | *[local-name() = 'Table'][not(../*[local-name() = 'ControlsToFilter']/*/*[local-name() = 'JoinList']/*[local-name() = 'TableToJoin'])]))" />
                <xsl:variable name="operator">
                  <xsl:choose>
                    <xsl:when test="$passthrough[*[local-name() = 'Name'] = 'FilterOperator']/*[local-name() = 'Value'] = '&gt;=' or substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 9) = 'FromFilter'">Greater_Than_Or_Equal</xsl:when>
                    <xsl:when test="$passthrough[*[local-name() = 'Name'] = 'FilterOperator']/*[local-name() = 'Value'] = '&lt;=' or substring(*[local-name() = 'Name'], string-length(*[local-name() = 'Name']) - 7) = 'ToFilter'">Less_Than_Or_Equal</xsl:when>
                    <xsl:otherwise>EqualsTo</xsl:otherwise>
                  </xsl:choose>
                </xsl:variable>
                <xsl:value-of select="concat('            if (this.', *[local-name() = 'Name'], '.Text != &quot;&quot;)&#10;            {&#10;')" />
                <xsl:for-each select="$step">
                  <xsl:value-of select="concat('                join = BaseClasses.Data.BaseFilter.CombineFilters(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, join, new BaseClasses.Data.ColumnJoinFilter(',
                    $gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'LeftJoinContent']/*[local-name() = 'Table']), '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'LeftJoinContent']/*[local-name() = 'Field'], '&quot;), ',
                    $gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'RightJoinContent']/*[local-name() = 'Table']), '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'RightJoinContent']/*[local-name() = 'Field'], '&quot;), BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, false));&#10;')" />
                </xsl:for-each>
                <xsl:value-of select="concat('                filter = BaseClasses.Data.BaseFilter.CombineFilters(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, filter, new BaseClasses.Data.ColumnValueFilter(',
                  $joined, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', $field, '&quot;), this.', *[local-name() = 'Name'], '.Text, BaseClasses.Data.BaseFilter.ComparisonOperator.', $operator, ', false));&#10;            }&#10;')" />
              </xsl:for-each>
              <xsl:for-each select="$shows">
                <xsl:value-of select="concat('            System.Web.UI.Control ', *[local-name() = 'Name'], ' = this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;);&#10;',
                  '            if (', *[local-name() = 'Name'], ' is System.Web.UI.WebControls.CheckBox ? !((System.Web.UI.WebControls.CheckBox)', *[local-name() = 'Name'], ').Checked : ', *[local-name() = 'Name'], ' is System.Web.UI.WebControls.ListControl &amp;&amp; ((System.Web.UI.WebControls.ListControl)', *[local-name() = 'Name'], ').SelectedValue == &quot;--ANY--&quot;)&#10;',
                  '            {&#10;                filter = all;&#10;                join = null;&#10;            }&#10;')" />
              </xsl:for-each>
              <xsl:value-of select="concat('',
                '            BaseClasses.Data.OrderBy orderBy = new BaseClasses.Data.OrderBy(false, false);&#10;')" />
              <xsl:for-each select="$sorts">
                <xsl:value-of select="concat('            if (this.', *[local-name() = 'Name'], '.SelectedValue.EndsWith(&quot; Asc&quot;) || this.', *[local-name() = 'Name'], '.SelectedValue.EndsWith(&quot; Desc&quot;))&#10;',
                  '                orderBy.Add(', $table, '.Instance.TableDefinition.ColumnList.GetByAnyName(this.', *[local-name() = 'Name'], '.SelectedValue.Substring(0, this.', *[local-name() = 'Name'], '.SelectedValue.LastIndexOf(&quot; &quot;))), this.', *[local-name() = 'Name'], '.SelectedValue.EndsWith(&quot; Asc&quot;) ? OrderByItem.OrderDir.Asc : OrderByItem.OrderDir.Desc);&#10;')" />
              </xsl:for-each>
              <xsl:for-each select="*[local-name() = 'OrderBys']/*">
                <xsl:value-of select="concat('            orderBy.Add(', $table, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'ColumnName'], '&quot;), OrderByItem.OrderDir.', *[local-name() = 'Direction'], ');&#10;')" />
              </xsl:for-each>
              <xsl:choose>
                <xsl:when test="$pager != ''">
                  <xsl:value-of select="concat('            int pageSize, pageIndex, count = 0;&#10;',
                    '            if (!int.TryParse(this.PageSize.Text, out pageSize) || pageSize &lt; 1)&#10;                pageSize = ', $size, ';&#10;',
                    '            if (!int.TryParse(this.CurrentPage.Text, out pageIndex))&#10;                pageIndex = 1;&#10;',
                    '            if (whereClause == null || whereClause.RunQuery)&#10;',
                    '                ', $table, '.Instance.GetRecordList(join, filter, null, orderBy, 0, 1, ref count);&#10;',
                    '            int pages = System.Math.Max(1, (count + pageSize - 1) / pageSize);&#10;',
                    '            if (this.command == &quot;FirstPage&quot;)&#10;                pageIndex = 1;&#10;',
                    '            if (this.command == &quot;PreviousPage&quot;)&#10;                pageIndex--;&#10;',
                    '            if (this.command == &quot;NextPage&quot;)&#10;                pageIndex++;&#10;',
                    '            if (this.command == &quot;LastPage&quot;)&#10;                pageIndex = pages;&#10;',
                    '            pageIndex = System.Math.Max(1, System.Math.Min(pageIndex, pages)) - 1;&#10;',
                    '            this.CurrentPage.Text = (pageIndex + 1).ToString();&#10;',
                    '            this.TotalPages.Text = pages.ToString();&#10;',
                    '            this.PageSize.Text = pageSize.ToString();&#10;',
                    '            this.TotalItems.Text = count.ToString();&#10;')" />
                </xsl:when>
                <xsl:when test="$typed &gt;= 1"><xsl:value-of select="concat('            int pageIndex = 0, pageSize = ', $typed, ';&#10;')" /></xsl:when>
                <xsl:otherwise><xsl:text>            int pageIndex = 0, pageSize = 100;&#10;</xsl:text></xsl:otherwise>
              </xsl:choose>
              <xsl:value-of select="concat('',
                '            writer.Write(', substring('System.Web.HttpUtility.HtmlEncode(this.message) + ', 1, 1000 * $editing), '&quot;&lt;table&gt;&quot;);&#10;',
                '            if (whereClause == null || whereClause.RunQuery)&#10;',
                '            foreach (BaseClasses.Data.BaseRecord record in ', $table, '.Instance.GetRecordList(join, filter, null, orderBy, pageIndex, pageSize))&#10;            {&#10;',
                '                writer.Write(&quot;&lt;tr&gt;&quot;);&#10;',
                '                foreach (BaseClasses.Data.BaseColumn column in ', cg:GetColumnsShown(*[local-name() = 'Table'], $table), ')&#10;',
                '                    writer.Write(&quot;&lt;td&gt;&quot; + ', substring('this.Input(column, record)', 1, 1000 * $editing), substring('System.Web.HttpUtility.HtmlEncode(column.ToDisplayString(record.GetValue(column), column.ToDisplayStringFormat ?? &quot;&quot;))', 1, 1000 * not($editing)), ' + &quot;&lt;/td&gt;&quot;);&#10;',
                '                writer.Write(this.Link(this.ResolveUrl(&quot;', cg:GetTablePageURL(*[local-name() = 'Table'], 'Show{SEP}{TABLE_NAME}'), '&quot;), &quot;Show&quot;, record) + this.Link(this.ResolveUrl(&quot;', cg:GetTablePageURL(*[local-name() = 'Table'], 'Edit{SEP}{TABLE_NAME}'), '&quot;), &quot;Edit&quot;, record)', substring(' + this.Delete(record)', 1, 1000 * boolean($delete)), ' + &quot;&lt;/tr&gt;&quot;);&#10;            }&#10;',
                '            writer.Write(&quot;&lt;/table&gt;&quot;', substring(' + &quot;&lt;input type=\&quot;submit\&quot; name=\&quot;&quot; + this.UniqueID + &quot;$Save\&quot; value=\&quot;Save\&quot; /&gt;&quot;', 1, 1000 * $editing), ');&#10;')" />
              <xsl:variable name="panelTable" select="string(*[local-name() = 'Table'])" />
              <xsl:call-template name="totals" />
              <!-- Each page total (FieldStatistic, Scope CurrentPage) of its table the sum of its field over the rows shown, a grand total (AllPages) over all the filters select. -->
              <xsl:for-each select="../*[*[local-name() = 'Type'] = 'FieldStatistic' and *[local-name() = 'Table'] = $panelTable]">
                <xsl:value-of select="concat('            System.Web.UI.ITextControl ', *[local-name() = 'Name'], ' = this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;) as System.Web.UI.ITextControl;&#10;',
                  '            if (', *[local-name() = 'Name'], ' != null &amp;&amp; (whereClause == null || whereClause.RunQuery))&#10;            {&#10;',
                  '                BaseClasses.Data.BaseColumn column = ', $table, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'Field'], '&quot;);&#10;')" />
                <xsl:choose>
                  <xsl:when test="*[local-name() = 'FieldStatisticScope'] = 'CurrentPage'">
                    <xsl:value-of select="concat('                decimal total = 0;&#10;',
                      '                foreach (BaseClasses.Data.BaseRecord record in ', $table, '.Instance.GetRecordList(join, filter, null, orderBy, pageIndex, pageSize))&#10;',
                      '                    total += record.GetValue(column).ToDecimal();&#10;',
                      '                ', *[local-name() = 'Name'], '.Text = total.ToString();&#10;            }&#10;')" />
                  </xsl:when>
                  <xsl:otherwise>
                    <xsl:value-of select="concat('                BaseClasses.Data.SqlBuilderColumnSelection sum = new BaseClasses.Data.SqlBuilderColumnSelection(false, false);&#10;',
                      '                sum.AddColumn(column, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Sum);&#10;',
                      '                ', *[local-name() = 'Name'], '.Text = ', $table, '.Instance.GetColumnStatistics(sum, join, filter, null, null, 0, 100);&#10;            }&#10;')" />
                  </xsl:otherwise>
                </xsl:choose>
              </xsl:for-each>
              <xsl:call-template name="charts" />
              <xsl:text>            base.RenderContents(writer);&#10;        }&#10;</xsl:text>
            </xsl:if>
            <xsl:if test="*[local-name() = 'Type'] = 'Record' and $edits">
              <xsl:variable name="table" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'Table']))" />
              <xsl:variable name="id">
                <xsl:choose>
                  <xsl:when test="*[local-name() = 'PanelStyle'] = 'EditRec_DTB_Parent'">this.RecordKey()</xsl:when>
                  <xsl:otherwise>null</xsl:otherwise>
                </xsl:choose>
              </xsl:variable>
              <xsl:call-template name="columns">
                <xsl:with-param name="table" select="$table" />
              </xsl:call-template>
              <xsl:call-template name="dropped">
                <xsl:with-param name="table" select="$table" />
              </xsl:call-template>
              <xsl:value-of select="concat('        private System.Collections.Generic.List&lt;System.Web.UI.WebControls.TextBox&gt; inputs = new System.Collections.Generic.List&lt;System.Web.UI.WebControls.TextBox&gt;();&#10;',
                '        private System.Web.UI.WebControls.Label message = new System.Web.UI.WebControls.Label();&#10;&#10;',
                '        private BaseClasses.IRecord Read(bool writable)&#10;        {&#10;',
                '            string id = ', $id, ';&#10;',
                '            BaseClasses.IPrimaryKeyTable keyed = ', $table, '.Instance as BaseClasses.IPrimaryKeyTable;&#10;',
                '            return id == null || keyed == null ? null : keyed.GetRecordData(id, writable);&#10;        }&#10;&#10;',
                '        protected override void OnInit(System.EventArgs e)&#10;        {&#10;            base.OnInit(e);&#10;',
                '            BaseClasses.IRecord record = this.Read(false);&#10;',
                '            this.Controls.Add(this.message);&#10;',
                '            this.Controls.Add(new System.Web.UI.LiteralControl(&quot;&lt;table&gt;&quot;));&#10;',
                '            foreach (BaseClasses.Data.BaseColumn column in ', cg:GetColumnsShown(*[local-name() = 'Table'], $table), ')&#10;            {&#10;',
                '                if (this.Dropped(column, record))&#10;                    continue;&#10;',
                '                System.Web.UI.WebControls.TextBox input = new System.Web.UI.WebControls.TextBox();&#10;',
                '                input.ID = &quot;Value&quot; + this.inputs.Count;&#10;',
                '                input.Columns = this.Columns(column);&#10;',
                '                input.Enabled = !column.IsValuesReadOnly;&#10;',
                '                if (record != null)&#10;                    input.Text = record.GetString(column);&#10;',
                '                this.inputs.Add(input);&#10;',
                '                this.Controls.Add(new System.Web.UI.LiteralControl(&quot;&lt;tr&gt;&lt;td&gt;&quot; + System.Web.HttpUtility.HtmlEncode(column.Name) + &quot;&lt;/td&gt;&lt;td&gt;&quot;));&#10;',
                '                this.Controls.Add(input);&#10;',
                '                this.Controls.Add(new System.Web.UI.LiteralControl(&quot;&lt;/td&gt;&lt;/tr&gt;&quot;));&#10;            }&#10;',
                '            this.Controls.Add(new System.Web.UI.LiteralControl(&quot;&lt;/table&gt;&quot;));&#10;',
                '            System.Web.UI.WebControls.Button save = new System.Web.UI.WebControls.Button();&#10;',
                '            save.ID = &quot;Save&quot;;&#10;            save.Text = &quot;Save&quot;;&#10;            save.Click += this.Save;&#10;',
                '            this.Controls.Add(save);&#10;        }&#10;&#10;',
                '        private void Save(object sender, System.EventArgs e)&#10;        {&#10;',
                '            BaseClasses.Utils.DbUtils.StartTransaction();&#10;            try&#10;            {&#10;',
                '                BaseClasses.IRecord record = this.Read(true);&#10;',
                '                if (record == null)&#10;                    record = ', $table, '.Instance.CreateRecord();&#10;',
                '                int i = 0;&#10;',
                '                foreach (BaseClasses.Data.BaseColumn column in ', cg:GetColumnsShown(*[local-name() = 'Table'], $table), ')&#10;                {&#10;',
                '                    if (!column.IsValuesReadOnly)&#10;                    {&#10;',
                '                        record.SetString(this.inputs[i].Text, column);&#10;',
                '                        if (!column.IsValidValue(record.GetValue(column)))&#10;',
                '                            throw new System.Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(column));&#10;                    }&#10;',
                '                    i++;&#10;                }&#10;',
                '                record.Save();&#10;                BaseClasses.Utils.DbUtils.CommitTransaction();&#10;            }&#10;',
                '            catch (System.Exception ex)&#10;            {&#10;',
                '                BaseClasses.Utils.DbUtils.RollBackTransaction();&#10;',
                '                this.message.Text = System.Web.HttpUtility.HtmlEncode(ex.Message);&#10;                return;&#10;            }&#10;',
                '            finally&#10;            {&#10;                BaseClasses.Utils.DbUtils.EndTransaction();&#10;            }&#10;',
                '            this.Page.Response.Redirect(&quot;', cg:GetTablePageURL(*[local-name() = 'Table'], 'Show{SEP}{TABLE_NAME}{SEP}Table'), '&quot;);&#10;        }&#10;')" />
              <xsl:text>&#10;        protected override void RenderContents(System.Web.UI.HtmlTextWriter writer)&#10;        {&#10;</xsl:text>
              <xsl:call-template name="charts" />
              <xsl:text>            base.RenderContents(writer);&#10;        }&#10;</xsl:text>
            </xsl:if>
            <xsl:if test="*[local-name() = 'Type'] = 'Record' and not($edits)">
              <xsl:variable name="table" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'Table']))" />
              <xsl:value-of select="concat('        protected override void RenderContents(System.Web.UI.HtmlTextWriter writer)&#10;        {&#10;',
                '            string id = this.RecordKey();&#10;',
                '            BaseClasses.IPrimaryKeyTable keyed = ', $table, '.Instance as BaseClasses.IPrimaryKeyTable;&#10;',
                '            BaseClasses.IRecord record = id == null || keyed == null ? null : keyed.GetRecordData(id, false);&#10;',
                '            writer.Write(&quot;&lt;table&gt;&quot;);&#10;',
                '            foreach (BaseClasses.Data.BaseColumn column in ', cg:GetColumnsShown(*[local-name() = 'Table'], $table), ')&#10;',
                '                writer.Write(&quot;&lt;tr&gt;&lt;td&gt;&quot; + System.Web.HttpUtility.HtmlEncode(column.Name) + &quot;&lt;/td&gt;&lt;td&gt;&quot; + (record == null ? &quot;&quot; : System.Web.HttpUtility.HtmlEncode(column.ToDisplayString(record.GetValue(column), column.ToDisplayStringFormat ?? &quot;&quot;))) + &quot;&lt;/td&gt;&lt;/tr&gt;&quot;);&#10;',
                '            writer.Write(&quot;&lt;/table&gt;&quot;);&#10;')" />
              <xsl:for-each select="../*[*[local-name() = 'Type'] = 'FieldValue' and *[local-name() = 'Table'] = current()/*[local-name() = 'Table'] and not(*[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:TreatAs']/*[local-name() = 'Value'] = 'FieldFilter')]">
                <xsl:value-of select="concat('            System.Web.UI.ITextControl ', *[local-name() = 'Name'], ' = this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;) as System.Web.UI.ITextControl;&#10;',
                  '            if (', *[local-name() = 'Name'], ' != null &amp;&amp; record != null)&#10;',
                  '                ', *[local-name() = 'Name'], '.Text = record.GetString(', $table, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'Field'], '&quot;));&#10;')" />
              </xsl:for-each>
              <xsl:call-template name="totals" />
              <xsl:call-template name="charts" />
              <xsl:text>            base.RenderContents(writer);&#10;        }&#10;</xsl:text>
            </xsl:if>
            <xsl:text>    }&#10;</xsl:text>
          </xsl:for-each>
          <xsl:text>#endregion&#10;}&#10;</xsl:text>
        </xsl:if>
      </xsl:when>
    </xsl:choose>
  </xsl:template>

  <!-- Each Literal of the page that looks up a query (the sums and counts wizard's LOOKUP of its data source) given the
       operation of the query's aggregate over the query's table (a count of records counts its rows): by each table panel of
       that table, with its filters, else over the whole table by the first panel that renders (a table's or a shown record's). -->
  <xsl:template name="totals">
    <xsl:variable name="panel" select="current()" />
    <xsl:variable name="first" select="not(preceding-sibling::*[*[local-name() = 'Type'] = 'Table' or (*[local-name() = 'Type'] = 'Record' and not(*[local-name() = 'PanelStyle'] = 'AddRec_DTB_Parent' or *[local-name() = 'PanelStyle'] = 'EditRec_DTB_Parent'))])" />
    <xsl:for-each select="../*[*[local-name() = 'Type'] = 'Literal']">
      <xsl:variable name="literal" select="string(*[local-name() = 'Name'])" />
      <xsl:variable name="query" select="normalize-space(substring-before(substring-after(*[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'InternalUse:InitializeFormula']/*[local-name() = 'Value'], 'LOOKUP('), ','))" />
      <xsl:for-each select="../*[*[local-name() = 'Name'] = $query]">
        <xsl:variable name="own" select="$panel/*[local-name() = 'Type'] = 'Table' and $panel/*[local-name() = 'Table'] = *[local-name() = 'Table']" />
        <xsl:variable name="source" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'Table']), '.Instance')" />
        <xsl:variable name="aggregate" select="*[local-name() = 'Selects']/*[*[local-name() = 'SQLOperation'] != 'None'][1]" />
        <xsl:variable name="operation" select="substring-before(substring-after('CountOf:Count Sum:Sum Average:Average Maximum:Max Minimum:Min ', concat($aggregate/*[local-name() = 'SQLOperation'], ':')), ' ')" />
        <xsl:variable name="column">
          <xsl:choose>
            <xsl:when test="string($aggregate/*[local-name() = 'Field']) = ''"><xsl:value-of select="concat('new BaseClasses.Data.StarColumn(1, &quot;', $literal, '&quot;, &quot;', $literal, '&quot;, ', $source, '.TableDefinition, &quot;', $literal, '&quot;)')" /></xsl:when>
            <xsl:otherwise><xsl:value-of select="concat($source, '.TableDefinition.ColumnList.GetByAnyName(@&quot;', $aggregate/*[local-name() = 'Field'], '&quot;)')" /></xsl:otherwise>
          </xsl:choose>
        </xsl:variable>
        <xsl:if test="$operation != '' and ($own or ($first and not(../*[*[local-name() = 'Type'] = 'Table' and *[local-name() = 'Table'] = current()/*[local-name() = 'Table']])))">
          <xsl:value-of select="concat('            System.Web.UI.ITextControl ', $literal, ' = this.FindControl(&quot;', $literal, '&quot;) as System.Web.UI.ITextControl;&#10;',
            '            if (', $literal, ' != null', substring(' &amp;&amp; (whereClause == null || whereClause.RunQuery)', 1, 1000 * $own), ')&#10;            {&#10;',
            '                BaseClasses.Data.SqlBuilderColumnSelection sum = new BaseClasses.Data.SqlBuilderColumnSelection(false, false);&#10;',
            '                sum.AddColumn(', $column, ', BaseClasses.Data.SqlBuilderColumnOperation.OperationType.', $operation, ');&#10;',
            '                ', $literal, '.Text = ', $source, '.GetColumnStatistics(sum, ', substring('join, filter', 1, 1000 * $own), substring('null, null', 1, 1000 * not($own)), ', null, null, 0, 100);&#10;            }&#10;')" />
        </xsl:if>
      </xsl:for-each>
    </xsl:for-each>
  </xsl:template>

  <!-- Each chart of the page, filled by the first panel that renders (a table's or a shown record's); an Add or Edit record panel (a naming container) fills those on it. -->
  <xsl:template name="charts">
    <xsl:if test="not(preceding-sibling::*[*[local-name() = 'Type'] = 'Table' or (*[local-name() = 'Type'] = 'Record' and not(*[local-name() = 'PanelStyle'] = 'AddRec_DTB_Parent' or *[local-name() = 'PanelStyle'] = 'EditRec_DTB_Parent'))]) or *[local-name() = 'PanelStyle'] = 'AddRec_DTB_Parent' or *[local-name() = 'PanelStyle'] = 'EditRec_DTB_Parent'">
      <xsl:for-each select="../*[*[local-name() = 'ControlClass'] = 'System.Web.UI.DataVisualization.Charting.Chart']">
        <xsl:variable name="chart" select="string(*[local-name() = 'Name'])" />
        <xsl:variable name="passthrough" select="*[local-name() = 'PassthroughAttributes']/*" />
        <xsl:variable name="label" select="string($passthrough[*[local-name() = 'Name'] = 'Formula:IndexLabel']/*[local-name() = 'Value'])" />
        <xsl:variable name="value" select="string($passthrough[*[local-name() = 'Name'] = 'Formula:ValueData']/*[local-name() = 'Value'])" />
        <xsl:for-each select="../*[*[local-name() = 'Name'] = $passthrough[*[local-name() = 'Name'] = 'DataSourceName']/*[local-name() = 'Value']]">
          <xsl:variable name="source" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName(*[local-name() = 'Table']), '.Instance')" />
          <xsl:variable name="cluster" select="*[local-name() = 'Cluster']" />
          <!-- The aggregate whose SelectAs the value formula names and the select whose Field the index label names, else the first of each (as QueryWizard keeps them). -->
          <xsl:variable name="valued" select="*[local-name() = 'Selects']/*[*[local-name() = 'SQLOperation'] != 'None' and *[local-name() = 'SelectAs'] = $value]" />
          <xsl:variable name="aggregate" select="$valued[1] | *[local-name() = 'Selects']/*[*[local-name() = 'SQLOperation'] != 'None' and not($valued)][1]" />
          <xsl:variable name="labelled" select="*[local-name() = 'Selects']/*[*[local-name() = 'SQLOperation'] = 'None' and *[local-name() = 'Field'] = $label]" />
          <xsl:variable name="index" select="$labelled[1] | *[local-name() = 'Selects']/*[*[local-name() = 'SQLOperation'] = 'None' and not($labelled)][1]" />
          <xsl:variable name="field" select="concat($cluster/*[local-name() = 'Field'], substring($index/*[local-name() = 'Field'], 1, 1000 * not($cluster)))" />
          <xsl:variable name="name" select="concat($index/*[local-name() = 'SelectAs'], substring($field, 1, 1000 * not(string($index/*[local-name() = 'SelectAs']))))" />
          <xsl:variable name="operation" select="substring-before(substring-after('CountOf:COUNT Sum:SUM Average:AVG Maximum:MAX Minimum:MIN ', concat($aggregate/*[local-name() = 'SQLOperation'], ':')), ' ')" />
          <!-- Each column keeps its own name, the one read (the aggregate the value formula's where it has none). -->
          <xsl:variable name="as" select="concat($aggregate/*[local-name() = 'SelectAs'], substring($value, 1, 1000 * not(string($aggregate/*[local-name() = 'SelectAs']))))" />
          <xsl:variable name="item">
            <xsl:choose>
              <xsl:when test="string($aggregate/*[local-name() = 'Field']) = ''">new BaseClasses.Data.SelectItem(BaseClasses.Data.SelectItem.ItemType.AllColumns, <xsl:value-of select="concat($source, ', &quot;', $as, '&quot;)')" /></xsl:when>
              <xsl:otherwise><xsl:value-of select="concat('new BaseClasses.Data.SelectItem(', $source, '.TableDefinition.ColumnList.GetByAnyName(@&quot;', $aggregate/*[local-name() = 'Field'], '&quot;), ', $source, ', false, &quot;', $as, '&quot;)')" /></xsl:otherwise>
            </xsl:choose>
          </xsl:variable>
          <xsl:value-of select="concat('            System.Web.UI.DataVisualization.Charting.Chart ', $chart, ' = this.FindControl(&quot;', $chart, '&quot;) as System.Web.UI.DataVisualization.Charting.Chart;&#10;',
            '            if (', $chart, ' != null)&#10;            {&#10;',
            '                BaseClasses.Data.DataSource source = new BaseClasses.Data.DataSource(&quot;', *[local-name() = 'Name'], '&quot;, ', $source, ', ', number(concat('0', *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'Top']/*[local-name() = 'Value'])), ', 0);&#10;',
            '                BaseClasses.Data.SelectItem index = new BaseClasses.Data.SelectItem(', $source, '.TableDefinition.ColumnList.GetByAnyName(@&quot;', $field, '&quot;), ', $source, ', false, &quot;', $name, '&quot;);&#10;')" />
          <xsl:choose>
            <xsl:when test="$cluster">
              <xsl:value-of select="concat('                source.SetClusters(index, ', number(concat('0', $cluster/*[local-name() = 'PeriodsShown'])), ', @&quot;', $cluster/*[local-name() = 'FirstStartDate'], '&quot;, @&quot;', $cluster/*[local-name() = 'Interval'], '&quot;);&#10;')" />
            </xsl:when>
            <xsl:otherwise>
              <xsl:value-of select="concat('                source.AddSelectItem(index);&#10;                source.AddAggregateOrderBy(&quot;', $as, '&quot;, OrderByItem.OrderDir.Asc);&#10;')" />
            </xsl:otherwise>
          </xsl:choose>
          <xsl:value-of select="concat('                source.AddSelectItem(new BaseClasses.Data.SelectItem(BaseClasses.Data.SelectItem.Operation.', $operation, ', ', $item, ', &quot;', $as, '&quot;));&#10;',
            '                string[] labels = ', substring('source.GetFormatedCluster()', 1, 27 * boolean($cluster)), substring(concat('source.GetStringColumn(&quot;', $name, '&quot;)'), 1, 1000 * not($cluster)), ';&#10;',
            '                decimal[] values = source.GetDecimalColumn(&quot;', $as, '&quot;);&#10;')" />
          <xsl:if test="($cluster and $passthrough[*[local-name() = 'Name'] = 'ChartType']/*[local-name() = 'Value'] = 'Bar') or (not($cluster) and not($passthrough[*[local-name() = 'Name'] = 'LargestFirst']/*[local-name() = 'Value'] = 'True'))">
            <xsl:text>                if (labels != null &amp;&amp; values != null)&#10;                {&#10;                    System.Array.Reverse(labels);&#10;                    System.Array.Reverse(values);&#10;                }&#10;</xsl:text>
          </xsl:if>
          <xsl:value-of select="concat('                ', $chart, '.Series.Add(&quot;Series1&quot;).Points.DataBindXY(labels, values);&#10;            }&#10;')" />
        </xsl:for-each>
      </xsl:for-each>
    </xsl:if>
  </xsl:template>

  <!-- The columns an input of an Add, Edit or Edit Table panel is as wide as: its field's visible width. -->
  <xsl:template name="columns">
    <xsl:param name="table" />
    <xsl:text>        private int Columns(BaseClasses.Data.BaseColumn column)&#10;        {&#10;</xsl:text>
    <xsl:for-each select="cg:GetColumnVisibleWidths(*[local-name() = 'Table'])">
      <xsl:value-of select="concat('            if (column == ', $table, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', @Name, '&quot;))&#10;                return ', @Width, ';&#10;')" />
    </xsl:for-each>
    <xsl:text>            return 25;&#10;        }&#10;&#10;</xsl:text>
  </xsl:template>

  <!-- An Add or Edit record panel's field value of its table on it (a text box) shows the record's value and is the input
       its column is read from on Save, in place of the column's own. -->
  <xsl:template name="dropped">
    <xsl:param name="table" />
    <xsl:text>        private bool Dropped(BaseClasses.Data.BaseColumn column, BaseClasses.IRecord record)&#10;        {&#10;            System.Web.UI.WebControls.TextBox input = null;&#10;</xsl:text>
    <xsl:for-each select="../*[*[local-name() = 'Type'] = 'FieldValue' and *[local-name() = 'Table'] = current()/*[local-name() = 'Table']]">
      <xsl:value-of select="concat('            if (input == null &amp;&amp; column == ', $table, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'Field'], '&quot;))&#10;',
        '                input = this.FindControl(&quot;', *[local-name() = 'Name'], '&quot;) as System.Web.UI.WebControls.TextBox;&#10;')" />
    </xsl:for-each>
    <xsl:text>            if (input == null)&#10;                return false;&#10;            if (record != null)&#10;                input.Text = record.GetString(column);&#10;            this.inputs.Add(input);&#10;            return true;&#10;        }&#10;&#10;</xsl:text>
  </xsl:template>

  <!-- The WHERE of a related table's panel in a record panel (its Querys, as the page builder keeps a related panel's key):
       the rows whose key is the shown record's, none without a record. -->
  <xsl:template name="related">
    <xsl:variable name="record" select="../*[*[local-name() = 'Name'] = current()/*[local-name() = 'Querys']/*/*[local-name() = 'RightQueryContent']/*[local-name() = 'Prefix']]" />
    <xsl:variable name="parent" select="concat($gNamespace, '.Business.', cg:GetTableAccessClassName($record/*[local-name() = 'Table']))" />
    <xsl:value-of select="concat('Base', $record/*[local-name() = 'Name'], ' panel = null;&#10;',
      '            for (System.Web.UI.Control c = this.Parent; c != null &amp;&amp; panel == null; c = c.Parent)&#10;                panel = c as Base', $record/*[local-name() = 'Name'], ';&#10;',
      '            string id = panel == null ? null : panel.RecordKey();&#10;',
      '            BaseClasses.IPrimaryKeyTable keyed = ', $parent, '.Instance as BaseClasses.IPrimaryKeyTable;&#10;',
      '            BaseClasses.IRecord record = id == null || keyed == null ? null : keyed.GetRecordData(id, false);&#10;',
      '            BaseClasses.Data.WhereClause whereClause = new BaseClasses.Data.WhereClause();&#10;',
      '            whereClause.RunQuery = record != null;&#10;')" />
    <xsl:for-each select="*[local-name() = 'Querys']/*">
      <xsl:value-of select="concat('            if (record != null)&#10;                whereClause.iAND(', $gNamespace, '.Business.', cg:GetTableAccessClassName(../../*[local-name() = 'Table']), '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'LeftQueryContent']/*[local-name() = 'Suffix'],
        '&quot;), BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, record.GetString(', $parent, '.Instance.TableDefinition.ColumnList.GetByAnyName(@&quot;', *[local-name() = 'RightQueryContent']/*[local-name() = 'Suffix'], '&quot;)));&#10;')" />
    </xsl:for-each>
    <xsl:text>            return whereClause;&#10;</xsl:text>
  </xsl:template>

  <xsl:template name="class">
    <xsl:param name="base" />
    <xsl:param name="roles" />
    <xsl:param name="keyed" />
    <xsl:value-of select="concat($gCommentPrefix, ' Generated; yours to change.&#10;#region &quot;Using statements&quot;&#10;using System;&#10;#endregion&#10;namespace ', $gNamespace, '.UI&#10;{&#10;    public partial class ', $class, ' : ', $base, '&#10;    {&#10;')" />
    <xsl:text>#region "Section 1: Place your customizations here."&#10;</xsl:text>
    <xsl:if test="$roles != ''">
      <xsl:value-of select="concat('        protected override void OnLoad(System.EventArgs e)&#10;        {&#10;            this.Authorize(@&quot;', $roles, '&quot;);&#10;            base.OnLoad(e);&#10;        }&#10;')" />
    </xsl:if>
    <xsl:if test="$gCodeType = 'Page'">
      <xsl:text>        protected override void OnPreRender(System.EventArgs e)&#10;        {&#10;            base.OnPreRender(e);&#10;            this.DataBind();&#10;        }&#10;</xsl:text>
    </xsl:if>
    <!-- A button control (Self/Type Button: the style's menu item, Menu_Item) gives its link, Button, the text, page, tool tip,
         CSS class, width and enabled the Button-Text, Button-RedirectURL, Button-ToolTip, Button-CssClass, Button-Width and
         Button-Enabled of the place that holds it (a menu's item) give it; with Button-RedirectStyle Popup the link opens its
         page in a pop-up window (BaseClasses' window.open builder), with NewWindow in a new window. -->
    <xsl:if test="$gCodeType = 'UserControl' and /*/*[local-name() = 'Self']/*[local-name() = 'Type'] = 'Button'">
      <xsl:text>        protected override void OnPreRender(System.EventArgs e)&#10;        {&#10;            base.OnPreRender(e);&#10;            System.Web.UI.WebControls.HyperLink link = (System.Web.UI.WebControls.HyperLink)this.FindControl("_Button");&#10;            link.Text = this.Attributes["Button-Text"];&#10;            link.NavigateUrl = this.Attributes["Button-RedirectURL"];&#10;            link.ToolTip = this.Attributes["Button-ToolTip"];&#10;            link.CssClass = this.Attributes["Button-CssClass"] ?? link.CssClass;&#10;            if (this.Attributes["Button-Width"] != null)&#10;                link.Width = System.Web.UI.WebControls.Unit.Parse(this.Attributes["Button-Width"]);&#10;            link.Enabled = this.Attributes["Button-Enabled"] != "False";&#10;            if (this.Attributes["Button-RedirectStyle"] == "Popup")&#10;                link.Attributes["onclick"] = BaseClasses.Web.AspxTextWriter.CreateJScriptFunctionCall_WindowOpen(BaseClasses.Web.AspxTextWriter.CreateJScriptStringLiteral(link.ResolveClientUrl(link.NavigateUrl)), null, "'width=800,height=600,resizable=yes,scrollbars=yes'", false) + ".focus(); return false;";&#10;            if (this.Attributes["Button-RedirectStyle"] == "NewWindow")&#10;                link.Target = "_blank";&#10;        }&#10;</xsl:text>
    </xsl:if>
    <xsl:if test="$keyed">
      <xsl:value-of select="concat('        protected override System.Collections.Specialized.NameValueCollection DeterminePostBackMode()&#10;        {&#10;',
        '            return this.Request.HttpMethod == &quot;POST&quot; ? base.DeterminePostBackMode() : null;&#10;        }&#10;')" />
    </xsl:if>
    <xsl:text>#endregion&#10;#region "Section 2: Do not modify this section."&#10;</xsl:text>
    <!-- A push, link or image button given a page (RedirectURL, the Action After Command wizard's Go to) sends the browser there when
         clicked: its Redirect command bubbles up to the page or user control holding it (Section 2, which a rebuild rewrites). -->
    <xsl:variable name="redirects" select="/*/*[local-name() = 'ComposedOf']/*[contains('|PushButton|LinkButton|ImageButton|', concat('|', *[local-name() = 'Type'], '|')) and *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'RedirectURL']]" />
    <xsl:if test="$redirects">
      <xsl:text>        protected override bool OnBubbleEvent(object source, System.EventArgs args)&#10;        {&#10;            string id = args is System.Web.UI.WebControls.CommandEventArgs &amp;&amp; ((System.Web.UI.WebControls.CommandEventArgs)args).CommandName == "Redirect" ? ((System.Web.UI.Control)source).ID : null;&#10;</xsl:text>
      <xsl:for-each select="$redirects">
        <xsl:value-of select="concat('            if (id == &quot;', *[local-name() = 'Name'], '&quot;)&#10;                this.Response.Redirect(@&quot;', *[local-name() = 'PassthroughAttributes']/*[*[local-name() = 'Name'] = 'RedirectURL']/*[local-name() = 'Value'], '&quot;);&#10;')" />
      </xsl:for-each>
      <xsl:text>            return base.OnBubbleEvent(source, args);&#10;        }&#10;</xsl:text>
    </xsl:if>
    <xsl:text>#endregion&#10;    }&#10;}&#10;</xsl:text>
  </xsl:template>
</xsl:stylesheet>
