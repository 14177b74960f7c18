' Declares the fields, constants, enums and child-control references of a set of designer panels
' and helper controls. The panels include a field display-style editor, a search/filter panel, a
' table-relations panel, an application explorer with code and database trees, a tree-backed combo
' box with its drop-down form, a resource picker, a see-also link panel and a role settings page.
' SettingsControlBase is the one type here that sets a contract its subclasses must fulfil. In
' most of the other types, shared state is held in Shared fields, which every instance of that
' type reads and writes as one value.
#Region " Imports "

Imports System.ComponentModel

#End Region

Namespace DesignerUI

    ''' <summary>
    ''' Editor state for how one field is displayed. The string constants are attribute names and
    ''' the values written to them, and the panels hold the option groups for each display style.
    ''' </summary>
    Friend Class FieldDisplayStyleControl
        Inherits Ak

        Friend controlName As String
        Friend fieldName As String
        Friend fieldInfo As Designer.W.l
        Friend isInitializing As Boolean
        Friend hasChanges As Boolean

        ''' <summary>
        ''' Attribute names for text box layout; TextMode takes one of the three values that follow.
        ''' </summary>
        Friend Const ColumnsAttribute = "Columns"
        Friend Const TextModeAttribute = "TextMode"
        Friend Const RowsAttribute = "Rows"
        ''' <summary>
        ''' The three TextMode values, matching the three rbtnTM radio buttons declared below.
        ''' </summary>
        Friend Const MultiLineValue = "MultiLine"
        Friend Const SingleLineValue = "SingleLine"
        Friend Const PasswordValue = "Password"
        ''' <summary>
        ''' Two spellings of the styling attribute; field_input is a class value to put in either
        ''' one.
        ''' </summary>
        Friend Const ClassAttribute = "Class"
        Friend Const CssClassAttribute = "CssClass"
        Friend Const FieldInputCssClass = "field_input"
        ''' <summary>
        ''' Checkbox attribute names whose natural values are the Yes and No constants below.
        ''' </summary>
        Friend Const CheckedValueAttribute = "CheckedValue"
        Friend Const UncheckedValueAttribute = "UncheckedValue"
        Friend Const YesValue = "Yes"
        Friend Const NoValue = "No"
        Friend Const AutoGenerateItemsAttribute = "AutoGenerateItems"
        Friend Const MaxGeneratedItemsAttribute = "MaxGeneratedItems"
        ''' <summary>
        ''' HTML entity for a non-breaking space.
        ''' </summary>
        Friend Const NonBreakingSpace = "&nbsp;"
        ''' <summary>
        ''' Composite format placeholder; String.Format with "{0}" and a single argument gives that
        ''' argument's default string form, so 12.5 formats as "12.5".
        ''' </summary>
        Friend Const DefaultFormatString = "{0}"
        ''' <summary>
        ''' Compound names of the form Control:Property, with the validator name before the colon
        ''' and its property after it.
        ''' </summary>
        Friend Const RequiredEnabledAttribute = "RequiredFieldValidator:Enabled"
        Friend Const RequiredInitialValueAttribute = "RequiredFieldValidator:InitialValue"
        Friend Const NotEditableMessage = "Only data in physical tables with primary keys are editable."
        Friend Const DataFormatAttribute = "DataFormat"
        Friend useDefaultFormat As Boolean
        Friend Const DefaultText = "(default)"
        Friend Const EnableIncrementDecrementAttribute = "EnableIncrementDecrementButtons"
        Friend textFormat As String
        Friend nullText As String
        Friend Const LoadDataAttribute = "LoadData"
        Friend Const SaveDataAttribute = "SaveData"
        Friend Const VisibleAttribute = "Visible"
        ''' <summary>
        ''' Opening delimiter of an ASP.NET server code block.
        ''' </summary>
        Friend Const CodeBlockStart = "<%"
        Friend Const FilenameFieldAttribute = "FilenameField"
        Friend downloadFileNameField As String
        Friend downloadContentField As String
        Friend Const DateSelectorTypeAttribute = "DateSelectorType"
        ''' <summary>
        ''' Same Control:Property form as the validator attribute names above.
        ''' </summary>
        Friend Const HyperLinkVisibleAttribute = "FvDsHyperLink:Visible"

        ''' <summary>
        ''' WithEvents lets methods declared with Handles clauses attach to these controls
        ''' automatically; assigning a new instance to the field moves those handlers to it.
        ''' </summary>
        Friend WithEvents pnlFileDownload As Panel
        Friend WithEvents lblFieldLabel As Label
        Friend WithEvents cmbField As ComboBox
        Friend WithEvents pbxFlDownLoadFldHelp As PictureBox
        Friend WithEvents txtTextFormat As TextBox
        Friend WithEvents InfoTip3 As AAAAAAW
        Friend WithEvents lblUseNullValueText As Label
        Friend WithEvents lblUseTextFormat As Label
        Friend WithEvents gbxEncoding As GroupBox
        Friend WithEvents rbtnNoEncoding As RadioButton
        Friend WithEvents rbtnEncodeWrap As RadioButton
        Friend WithEvents rbtnEncodeNoWrap As RadioButton
        Friend isFileDownload As Boolean
        ''' <summary>
        ''' Holds one of the controlStyles values below.
        ''' </summary>
        Friend currentStyle As controlStyles
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents gbxDSOptions As LabeledLine
        Friend WithEvents pnlLiteralLabelStyleOptions As Panel
        Friend WithEvents pnlTextBoxStyleOptions As Panel
        Friend WithEvents pnlCheckBoxStyleOptions As Panel
        Friend WithEvents pnlListStyleOptions As Panel
        Friend WithEvents txtNullText As TextBox
        Friend WithEvents InfoTip1 As AAAAAAW
        Friend WithEvents lblTextBoxColumns As Label
        Friend WithEvents lblTextBoxRows As Label
        Friend WithEvents lblASPRows As Label
        Friend WithEvents lblRTEHeightPixels As Label
        Friend WithEvents lblRTEWidthPixels As Label
        Friend WithEvents lblRTEHeight As Label
        Friend WithEvents lblRTEWidth As Label
        Friend WithEvents txtRTEHeight As Global.AG
        Friend WithEvents txtRTEWidth As Global.AG
        Friend WithEvents lblEditorType As Label
        Friend WithEvents cmbEditorType As ComboBox
        Friend WithEvents cmbShowAsHTML As ComboBox
        Friend WithEvents lblShowAsHTML As Label
        Friend WithEvents txtCheckedValue As TextBox
        Friend WithEvents txtUncheckedValue As TextBox
        Friend WithEvents lblCheckedValue As Label
        Friend WithEvents lblUncheckedValue As Label
        Friend WithEvents rbtnTMPassword As RadioButton
        Friend WithEvents rbtnTMMultiLine As RadioButton
        Friend WithEvents rbtnTMSingleLine As RadioButton
        Friend WithEvents rbtnCreateFromDB As RadioButton
        Friend WithEvents lblMaxItemsToDisplay As Label
        Friend WithEvents rbtnSpecifyItems As RadioButton
        Friend WithEvents InfoTip2 As AAAAAAW
        Friend WithEvents pnlButtonStyleOptions As Ap
        Friend WithEvents txtSpecifiedItems As TextBox
        Friend WithEvents ttpToolTip As ToolTip
        Friend WithEvents txtTextBoxColumns As Global.AG
        Friend WithEvents txtTextBoxRows As Global.AG
        Friend WithEvents txtMaxItemsToDisplay As Global.AG
        Friend WithEvents btnEditDisplayProperties As Button
        Friend WithEvents lblTableFieldLabel As Label
        Friend WithEvents lblTableField As Label
        Friend WithEvents lblNoTableField As Label
        Friend WithEvents lblTextMode As Label
        Friend WithEvents cbxSaveData As CheckBox
        Friend WithEvents ttpSaveDataInfoTip As AAAAAAW
        Friend WithEvents cbxUseDateSelector As CheckBox
        Friend WithEvents gbxDisplayFormat As LabeledLine
        Friend WithEvents cbxVisible As CheckBox
        Friend WithEvents PictureBox1 As PictureBox
        Friend WithEvents cmbDisplayFormat As ComboBox
        Friend WithEvents lblDisplayFormat As Label
        Friend WithEvents pbxListStyleHelp As PictureBox
        Friend WithEvents cbxRequired As CheckBox
        Friend WithEvents pnlDateSelectorOptions As Panel
        Friend WithEvents rbtnUseDateSelectorPopup As RadioButton
        Friend WithEvents rbtnUseDateSelectorDefault As RadioButton
        Friend WithEvents rbtnUseDateSelectorAuto As RadioButton
        Friend WithEvents rbtnUseDateSelectorNo As RadioButton
        Friend WithEvents lblDateSelectorOption As Label

        ''' <summary>
        ''' Thirteen display styles numbered 0 through 12. The numbers are explicit, so an integer
        ''' stored or cast keeps its meaning even if members are reordered; for example, casting 11
        ''' always gives DSTextBox.
        ''' </summary>
        Friend Enum controlStyles
            DSCheckBox = 0
            DSDropDownList = 1
            DSFileUpload = 2
            DSImage = 3
            DSImageButton = 4
            DSLabel = 5
            DSLinkButton = 6
            DSListBox = 7
            DSLiteral = 8
            DSPushButton = 9
            DSRadioButtonList = 10
            DSTextBox = 11
            DSFileDownLoad = 12
        End Enum
    End Class

    ''' <summary>
    ''' Holds one process-wide switch.
    ''' </summary>
    Friend Class FeatureSwitch

        ''' <summary>
        ''' Shared, so there is a single value for all code; it reads False until something assigns
        ''' it.
        ''' </summary>
        Friend Shared Enabled As Boolean

    End Class

    Friend Class SearchFilterControl
        Inherits Global.t
        Friend isLoaded As Boolean
        Friend selectedNode As TreeNode
        Friend selectedIndex As Integer
        ''' <summary>
        ''' Each inner list is one row of strings, so a filter of two conditions is a list holding
        ''' two lists.
        ''' </summary>
        Friend conditions As List(Of List(Of String))
        ''' <summary>
        ''' The two mode names this panel uses.
        ''' </summary>
        Friend Const SearchMode = "Search"
        Friend Const FilterMode = "Filter"
        Friend hasChanges As Boolean
    End Class

    Partial Friend Class TableRelationsControl
        Inherits Global.t
        ''' <summary>
        ''' The two kinds of parent panel the relations view can be placed under.
        ''' </summary>
        Friend Enum ParentType
            RecordPanel
            TablePanel
        End Enum

        Partial Friend Class RelationComparer
            Implements IComparer
            Friend TableName As String
            Friend ColumnName As String
            Friend RelatedTableName As String
            Friend RelatedColumnName As String
        End Class

        ''' <summary>
        ''' As a Structure, a StringPair is copied on assignment and when passed ByVal, so changing
        ''' First or Second on a copy leaves the original unchanged.
        ''' </summary>
        Friend Structure StringPair
            Friend First As String
            Friend Second As String
        End Structure

        Friend Enum ItemKind
            ''' <summary>
            ''' Members take implicit values 0, 1 and 2 in declaration order.
            ''' </summary>
            First
            Second
            Third
        End Enum

        Friend layoutType As Designer.LayoutType
        Friend isLoaded As Boolean
        Friend tables As ArrayList
        ''' <summary>
        ''' Nested string lists, one inner list per relation.
        ''' </summary>
        Friend relations As List(Of List(Of String))
        ''' <summary>
        ''' Caption for the group of tables that have no relation.
        ''' </summary>
        Friend Const UnrelatedTablesText = "Unrelated Tables"
        ''' <summary>
        ''' Hashtable keys and values are typed as Object, so lookups need a cast back to the stored
        ''' type.
        ''' </summary>
        Friend tableLookup As Hashtable
    End Class

    ''' <summary>
    ''' Tree node that carries its own property table and a loaded flag.
    ''' </summary>
    Friend Class PropertyTreeNode
        Inherits TreeNode
        Friend properties As Hashtable
        Friend isLoaded As Boolean
    End Class

    Partial Friend Class ApplicationExplorer
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

        ''' <summary>
        ''' Members have no explicit values, so they number 0 upward in order, from myapp_gif = 0 to
        ''' databaseField_gif = 33. Inserting a member in the middle shifts every later value, which
        ''' changes the meaning of any integer already stored or compared against them.
        ''' </summary>
        Friend Enum TreeImage
            myapp_gif
            html_gif
            database_gif
            application_gif
            documentation_gif
            folder_gif
            folder_aspx_gif
            folder_vb_gif
            folder_cs_gif
            folder_sql_gif
            mydoc_gif
            aspx_gif
            aspx_vb_gif
            aspx_start_gif
            sp_top_mp_gif
            ascx_gif
            ascx_vb_gif
            vb_gif
            cs_gif
            sql_gif
            image_gif
            config_gif
            css_gif
            blank_gif
            table_normal_gif
            table_unlinked_gif
            view_normal_gif
            view_unlinked_gif
            queries_gif
            report_gif
            word_gif
            sitemap_gif
            master_gif
            databaseField_gif
        End Enum

        Partial Private Class TreeItem
            Implements IComparable
            Friend Key As String
            Friend Name As String
            Friend Path As String
            Friend Title As String
            Friend IsFolder As Boolean
            Friend IsIncluded As Boolean
            Friend IsSelected As Boolean
            Friend IsExpanded As Boolean
            Friend IsHidden As Boolean
        End Class

        ''' <summary>
        ''' Captions for the three layer nodes in the code tree.
        ''' </summary>
        Friend Const PresentationLayerText = "Presentation Layer (Pages)"
        Friend Const BusinessLayerText = "Business Layer"
        Friend Const DataAccessLayerText = "Data Access Layer"
        ''' <summary>
        ''' Leading space shows it is meant to be appended after a name.
        ''' </summary>
        Friend Const OfflineSuffix = " - OFFLINE"

        Friend flag1 As Boolean
        Friend flag2 As Boolean
        Friend flag3 As Boolean
        Friend flag4 As Boolean
        Friend flag5 As Boolean
        Friend flag6 As Boolean
        Friend flag7 As Boolean

        Friend WithEvents codeTree As ExplorerTreeView
        Friend WithEvents dbTree As ExplorerTreeView
        Friend WithEvents _mainFormInstance As Main.U

        Friend WithEvents codeTab As ComponentFactory.Krypton.Navigator.KryptonPage
        Friend WithEvents dbTab As ComponentFactory.Krypton.Navigator.KryptonPage
        Friend WithEvents docTab As ComponentFactory.Krypton.Navigator.KryptonPage
        Friend WithEvents CustomPalette As ComponentFactory.Krypton.Toolkit.KryptonPalette

        ''' <summary>
        ''' Like OfflineSuffix, this starts with a space so it reads correctly when appended to a
        ''' name.
        ''' </summary>
        Friend Const PageSuffix As String = " Page"
        Friend flag8 As Boolean = False
        Friend pageName As String

        'delegate to a function to handle the event
        Public Delegate Sub ActionCallback()

        Friend currentPath As String
        Friend callback1 As AAAAAAN
        Friend callback2 As AAAAAAN
        Friend callback3 As AAAAAAN
        Friend callback4 As AAAAAAN
        Friend callback5 As AAAAAAN
        Friend callback6 As AAAAAAN
        Friend callback7 As AAAAAAN
        Friend callback8 As AAAAAAN
        Friend callback9 As AAAAAAN
        Friend callback10 As AAAAAAN
        Friend callback11 As AAAAAAN
        Friend callback12 As AAAAAAN
        Friend callback13 As AAAAAAN
        ''' <summary>
        ''' Shared, so every ApplicationExplorer instance sees the same value.
        ''' </summary>
        Friend Shared sharedFlag As Boolean
        Friend flag9 As Boolean
        Friend callback14 As AAAAAAN

        Friend currentNode As TreeNode

        ''' <summary>
        ''' Older ContextMenu component; its items are CoolMenuItem entries, while the
        ''' Toolbar-suffixed fields are ToolStripMenuItem counterparts for the same new-file
        ''' commands.
        ''' </summary>
        Friend WithEvents ctxMenu As ContextMenu

        ''' <summary>
        ''' Each of the three new-file commands has a pair of items: a context-menu item and a
        ''' toolbar item.
        ''' </summary>
        Friend WithEvents miNewASPXPage As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miNewASPXPageToolbar As ToolStripMenuItem
        Friend WithEvents miNewASCXPage As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miNewASCXPageToolbar As ToolStripMenuItem
        Friend WithEvents miNewMasterPage As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miNewMasterPageToolbar As ToolStripMenuItem
        Friend WithEvents miNewPage As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miNewQuery As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miNewDB As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miSetAsStartPage As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miRunPage As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miSetAsDefaultMaster As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miSetAsDefaultTopMaster As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miSetAsDefaultMenu As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miShowContentPages As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miCopy As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miDelete As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miRename As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miConfigure As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miScanForChanges As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miIncludeInApplication As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miAcceptChanges As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miIncludeTable As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miAllowEditing As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miCodeCustomizations As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miCodeTelescope As Genghis.Windows.Forms.CoolMenuItem

        Friend menuFlag1 As Boolean
        Friend menuFlag2 As Boolean
        Friend menuFlag3 As Boolean
        Friend menuFlag4 As Boolean
        Friend menuFlag5 As Boolean
        Friend menuFlag6 As Boolean

        Friend lastNode As TreeNode

    End Class

    ''' <summary>
    ''' Tree view derived from a custom-state tree, adding one integer state value.
    ''' </summary>
    Friend Class ExplorerTreeView
        Inherits Genghis.Windows.Forms.CustomStateTreeView
        Friend stateValue As Integer
    End Class

    ''' <summary>
    ''' MustInherit, so it cannot be created directly. Every concrete subclass, such as
    ''' RoleSettingsControl, must supply GetValue.
    ''' </summary>
    Friend MustInherit Class SettingsControlBase
        Inherits UserControl

        ''' <summary>
        ''' Returns the setting stored under the given key as a string.
        ''' </summary>
        Friend MustOverride Function GetValue(ByVal key As String) As String
    End Class

    ''' <summary>
    ''' Horizontal rule with a caption.
    ''' </summary>
    Friend Class LabeledLine
        Inherits UserControl

        ''' <summary>
        ''' Shared, so these widths apply to every LabeledLine; they are 0 until assigned.
        ''' </summary>
        Friend Shared DefaultWidth As Integer
        Friend Shared DefaultLabelWidth As Integer
        Friend Shared DefaultLineWidth As Integer

        Friend components As System.ComponentModel.IContainer

        Friend WithEvents pnlLineContainer As Panel
        Friend WithEvents lblLineText As Label
        Friend WithEvents linePanel As Panel

    End Class

    Friend Class TreeComboBox
        Inherits UserControl

        ''' <summary>
        ''' Fixed 25 by 25 size of the drop-down button.
        ''' </summary>
        Friend Const ButtonWidth As Integer = 25
        Friend Const ButtonHeight As Integer = 25

        Friend isUpdating As Boolean
        Friend components As IContainer
        Friend selectedIndex As Integer

        ''' <summary>
        ''' Invoked with the selected node's text; it holds Nothing until a handler is assigned, so
        ''' callers must check for Nothing before invoking it.
        ''' </summary>
        Friend selectedNodeCallback As SelectedNodeHandler

        ''' <summary>
        ''' VB lets a delegate type be declared after fields that use it within the same class.
        ''' </summary>
        Friend Delegate Sub SelectedNodeHandler(ByVal selectedNode As String)

        ''' <summary>
        ''' Parameterless notification, with the same Nothing check needed before invoking it.
        ''' </summary>
        Friend notifyCallback As NotifyHandler

        Friend Delegate Sub NotifyHandler()

        Friend WithEvents tbxSelectedItem As TextBox
        ''' <summary>
        ''' Separate form that hosts the tree shown under the text box.
        ''' </summary>
        Friend WithEvents treeForm As TreeDropDownForm
        Friend WithEvents btnDropDown As Button

        Friend WithEvents trvCurrentTree As TreeView
        Friend imageCount As Integer

    End Class

    Friend Class TreeDropDownForm
        Inherits Form

        ' event handler to pass the selected node back to the combination textbox/combobox up
        ' to a event handler in the form containing the combo/text control
        ' anyone else can handle this event for the particular node given
        Friend nodeSelectedCallback As NodeSelectedHandler
        Friend Delegate Sub NodeSelectedHandler(ByVal nodeName As String)

        Friend WithEvents trvTree As TreeView
        Friend components As System.ComponentModel.IContainer
        ''' <summary>
        ''' Shared across every TreeDropDownForm, so one flag records the shown state for all
        ''' instances.
        ''' </summary>
        Friend Shared isDropDownShown As Boolean
    End Class

    Friend Class ResourceSelector
        Inherits UserControl

        Friend selectedKey As String
        ''' <summary>
        ''' SortedList keeps entries ordered by key and raises an error on Add with a key already
        ''' present.
        ''' </summary>
        Friend resources As SortedList

        ''' <summary>
        ''' Prefix for the text shown beside the selected resource; the trailing space separates it
        ''' from the value that follows.
        ''' </summary>
        Friend Const DisplaysAsPrefix = "Displays as: "
        Friend components As IContainer

        Friend WithEvents cmbResourceList As ComboBox
        Friend WithEvents ttpInfoTip As AAAAAAW

        Friend WithEvents lblShowAs As Label

    End Class

    ''' <summary>
    ''' Panel of links to related topics, with a text box.
    ''' </summary>
    Friend Class SeeAlsoPanel
        Inherits UserControl

        Friend components As System.ComponentModel.IContainer

        Friend WithEvents UserCollapsiblePanel As Panel
        Friend WithEvents tbxSeeAlso As TextBox
        Friend WithEvents lnkMovingApps As LinkLabel
        Friend WithEvents lnkNoSeeApp As LinkLabel
        Friend WithEvents lnkAdvancedPageLayout As LinkLabel
        Friend WithEvents lnkViewSourceCode As LinkLabel
        Friend WithEvents lnkGenDoc As LinkLabel
        Friend WithEvents lnkAddSecurity As LinkLabel

    End Class

    Partial Friend Class RoleSettingsControl
        Inherits SettingsControlBase

        ''' <summary>
        ''' Three scope choices for where role settings apply.
        ''' </summary>
        Friend Const AllApplicationsText As String = "All Web Applications"
        Friend Const CurrentApplicationText As String = "Current Web Application Specific"
        Friend Const OtherApplicationText As String = "Other Web Application"


        Friend isInitialized As Boolean
        Friend configFileName As String
        Friend selectedIndex As Integer
        Friend applicationConfigs As Hashtable
        Friend hasChanges As Boolean
        Friend applicationName As String
        Friend roleNames As List(Of String)
        Friend isFirstUpdate As Boolean
        ''' <summary>
        ''' Leading space so it can be appended after a name.
        ''' </summary>
        Friend Const NotFoundSuffix = " (not found)"
        Friend suppressHighlight As Boolean
        ''' <summary>
        ''' Shared, so one cache serves every RoleSettingsControl instance.
        ''' </summary>
        Friend Shared configCache As Hashtable

        Friend scrollPosition As Integer
        Friend itemCount As Integer
        Friend applicationInfo As Designer.W.x

        Friend project As Designer.AV
        Friend databaseConnection As BaseClasses.Configuration.DatabaseConnection
        Friend components As IContainer

        ''' <summary>
        ''' Multi-select tree that lists the roles.
        ''' </summary>
        Friend WithEvents mstvRoles As CSharpUtilities.CustomControls.TreeViewMultiSelectVer2

    End Class

End Namespace
