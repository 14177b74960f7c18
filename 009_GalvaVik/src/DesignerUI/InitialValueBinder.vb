' Lets the designer choose an initial value for a bound field: none, today's date, today's date
' and time, the logged-in user's ID, a custom formula, a quoted constant, or a URL query-string
' parameter. On construction it reads the Table and Field attributes, loads their schema, and then
' parses the stored "Text" passthrough back into a checked radio button and a filled text box. The
' radio Click handlers keep only the chosen option's text box enabled. SaveBindings turns the
' checked option back into a VB or C# expression in that same passthrough, so the parsing on load
' has to stay the mirror of what save writes.
Imports BaseClasses

Imports BaseClasses.Configuration

Namespace DesignerUI
Friend Class InitialValueBinder
    Inherits GalvaVik.DesignerUI.TagBinderBase

    ''' <summary>
    ''' Name of the passthrough that holds the initial-value expression; both load and save read and
    ''' write it.
    ''' </summary>
    Private Const TEXT_PARAM_NAME As String = "Text"

    'Visual Basic constants
    Private Const PARAM_TODAYS_DATE_ONLY = "DateTime.Now.ToShortDateString()"
    ''' <summary>
    ''' Each constant is a code fragment stored verbatim in the passthrough, and load finds the
    ''' option again by searching for these same strings.
    ''' </summary>
    Private Const PARAM_TODAYS_DATE = "DateTime.Now.ToString()"
    Private Const PARAM_LOGGEDIN_USERID_VB = "BaseClasses.Utils.SecurityControls.GetCurrentUserID()"
    ''' <summary>
    ''' Query-string start/end pairs bracket the parameter name: parentheses for VB, square brackets
    ''' for C#, e.g. Me.Page.Request.QueryString("id").
    ''' </summary>
    Private Const PARAM_REQUEST_QUERYSTRING_START_VB = "Me.Page.Request.QueryString(""" 
    Private Const PARAM_REQUEST_QUERYSTRING_END_VB = """)"
    Private Const PARAM_LOGGEDIN_USERID_CS = "BaseClasses.Utils.SecurityControls.GetCurrentUserID()"
    Private Const PARAM_REQUEST_QUERYSTRING_START_CS = "this.Page.Request.QueryString[""" 
    Private Const PARAM_REQUEST_QUERYSTRING_END_CS = """]"


    ''' <summary>
    ''' Parameterless constructor, used where no tree node or component definition is available; it
    ''' skips attribute loading.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

End Class 'InitialValueBinder

#Region " Binder "

#Region "// BINDER CODE"
Partial Class InitialValueBinder

    ''' <summary>
    ''' Runs the designer setup first, so that the labels and radio buttons exist before
    ''' InitializeBindableControls fills them from the node's attributes.
    ''' </summary>
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, "FieldValue")

        'This call is required by the Win Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        InitializeBindableControls(node)
    End Sub

    ''' <summary>
    ''' Fills the table/field label and loads schema definitions, then sets up the initial-value
    ''' panel from the saved passthrough.
    ''' </summary>
    Private Sub InitializeBindableControls(ByVal node As BinderTreeNode)
        ' Initialization of Field Name Text Box

        If (GetAttribute("Table") <> "") Then
            ' A table with no field still shows the table label, but with "(no field selected)" in
            ' place of the field text.
            If GetAttribute("Field") <> "" Then
                lblTableField.Text = GalvaVik.Designer.TableNamingManager.GetFieldDisplayText(GetAttribute("Table"), GetAttribute("Field"))
            Else
                lblTableField.Text = "(no field selected)"
            End If
            lblNoTableField.Visible = False
        Else
            lblTableField.Visible = False
            lblNoTableField.Visible = True
        End If

        ' Fetch the Table schema definition and initialize it here

        SetTableDef(GetAttribute("Table"))
        ' Must run before InitializeInitialValuesPanel, which reads CurrentColumnDef to decide
        ' whether the today's-date option is allowed.
        SetColumnDef(GetAttribute("Field"))

        InitializeInitialValuesPanel()
    End Sub

    ''' <summary>
    ''' Sets which options are enabled, then selects the option that matches the saved Text
    ''' passthrough and restores its input text.
    ''' </summary>
    Private Sub InitializeInitialValuesPanel()
        'Set buttons to no table or column selected state.
        If GetAttribute("Table") = "" OrElse GetAttribute("Field") = "" Then
            ' Without both a table and a field nothing can be bound, so the whole panel is
            ' disabled and no saved value is parsed.
            pnlInitialValues.Enabled = False
            Exit Sub
        End If

        'Make sure the logged in user button is enabled properly
        Dim webconfigSettings As New GalvaVik.Designer.WebConfigSettings(False)

        ' The logged-in-user option depends on the configured authentication type; a missing
        ' setting disables it, and an unrecognised value leaves its enabled state as it was.
        Dim appSetting As GalvaVik.Designer.AppSettingsItem = webconfigSettings.GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)
        If (Not appSetting Is Nothing) Then
            Dim configValue As String = appSetting.Value
            If configValue = "ActiveDirectory" Then
                rbtnLoggedInUserID.Enabled = True
            ElseIf configValue = "WindowsSecurity" Then
                rbtnLoggedInUserID.Enabled = True
            ElseIf configValue = "SharePoint" Then
                rbtnLoggedInUserID.Enabled = True
            ElseIf configValue = "ProprietorySecurity" Then
                ' Custom security only offers the user ID when the application has a user table.
                rbtnLoggedInUserID.Enabled = GalvaVik.Designer.ApplicationFunctions.IsUserTablePresent()
            ElseIf configValue = "None" Then
                rbtnLoggedInUserID.Enabled = False
            End If
        Else
            rbtnLoggedInUserID.Enabled = False
        End If

        ' Disable Today's date and time if the column is a credit card date column
        If Not CurrentColumnDef Is Nothing AndAlso CurrentColumnDef.Type = "Credit Card Date" Then
            ' Only the date-and-time option is turned off for credit card date columns; date-only
            ' stays as it was.
            rbtnTodaysDate.Enabled = False
        Else
            rbtnTodaysDate.Enabled = True
        End If

        Dim displayStyle As String = GetAttribute("FieldDisplayStyle")
        Select Case displayStyle
            ' Only these display styles can take an initial value; any other style disables the
            ' panel.
            Case "Label", "Literal", "TextBox"

                pnlInitialValues.Enabled = True
                Dim txtSVDBText As String = Me.GetPassthrough(TEXT_PARAM_NAME)
                ' An empty Text means no initial value has been saved, so "no special value" is
                ' selected and every text box is disabled.
                If txtSVDBText = "" Then
                    rbtnNoSpecialValue.Checked = True
                    ' Setting Checked in code does not raise Click, so each branch calls the
                    ' matching handler directly to sync the text boxes.
                    rbtnNoSpecialValue_Click(Nothing, Nothing)
                    Exit Select
                End If
                Dim svdbText As String = UnwrapSVDB(txtSVDBText, CurrentCompositorName)
                ' Checks run in this order, but a formula whose text contains a query-string marker
                ' still reloads as a formula rather than as a URL parameter.
                If svdbText.IndexOf(PARAM_REQUEST_QUERYSTRING_START_VB) > -1 AndAlso Not svdbText.StartsWith("EvaluateForumla(""") Then
                    rbtnURLParam.Checked = True
                    rbtnURLParam_Click(Nothing, Nothing)
                    ' Extracts the name between the quotes: for Me.Page.Request.QueryString("id"),
                    ' the start is just after (" and the end is the last "), which gives id.
                    Dim index As Integer = (txtSVDBText.IndexOf("(""") + 2)
                    Dim lastIndex As Integer = txtSVDBText.LastIndexOf(PARAM_REQUEST_QUERYSTRING_END_VB)
                    txtURLParam.Text = txtSVDBText.Substring(index, lastIndex - index)
                ElseIf svdbText.IndexOf(PARAM_REQUEST_QUERYSTRING_START_CS) > -1 AndAlso Not svdbText.StartsWith("EvaluateForumla(""") Then
                    rbtnURLParam.Checked = True
                    rbtnURLParam_Click(Nothing, Nothing)
                    Dim index As Integer = (txtSVDBText.IndexOf("[""") + 2)
                    Dim lastIndex As Integer = txtSVDBText.LastIndexOf(PARAM_REQUEST_QUERYSTRING_END_CS)
                    txtURLParam.Text = txtSVDBText.Substring(index, lastIndex - index)
                ElseIf svdbText.IndexOf(PARAM_TODAYS_DATE_ONLY) > -1 Then
                    rbtnTodaysDateOnly_Click(Nothing, Nothing)
                    rbtnTodaysDateOnly.Checked = True
                ElseIf svdbText.IndexOf(PARAM_TODAYS_DATE) > -1 Then
                    rbtnTodaysDate_Click(Nothing, Nothing)
                    rbtnTodaysDate.Checked = True
                ElseIf svdbText.IndexOf(PARAM_LOGGEDIN_USERID_CS) > -1 Then
                    rbtnLoggedInUserID_Click(Nothing, Nothing)
                    rbtnLoggedInUserID.Checked = True

                ElseIf svdbText.IndexOf(PARAM_LOGGEDIN_USERID_VB) > -1 Then
                    rbtnLoggedInUserID_Click(Nothing, Nothing)
                    rbtnLoggedInUserID.Checked = True

                ElseIf svdbText.StartsWith("""") Then
                    'Constant strings start with a quote character which is also the beginning
                    'string constant character in both vb and c#.
                    Dim svdbConstant As String = svdbText.Substring(1, svdbText.Length - 2)
                    rbtnConstant_Click(Nothing, Nothing)
                    rbtnConstant.Checked = True
                    ' Saved constants have their inner quotes doubled and are wrapped in quotes:
                    ' "say ""hi""" loses its outer quotes to become say ""hi"", and the Replace
                    ' turns that into say "hi".
                    txtConstant.Text = svdbConstant.Replace("""""", """")
                Else
                    ' Anything else is taken to be a saved formula of the form
                    ' EvaluateForumla("...").
                    rbtnCustomFunction_Click(Nothing, Nothing)
                    rbtnCustomFunction.Checked = True
                    ' The prefix is 17 characters, so stripping it from EvaluateForumla("A +
                    ' ""b""") leaves A + ""b""").
                    Dim expressionStart As Integer = "EvaluateForumla(""".Length
                    'Do not include ")
                    txtSVDB.Text = svdbText.Substring(expressionStart)
                    ' Dropping the trailing ") and undoubling the quotes turns A + ""b""") into A
                    ' + "b", the text that was typed.
                    Dim expressionEnd As Integer = txtSVDB.Text.Length - 2
                    txtSVDB.Text = txtSVDB.Text.Substring(0, expressionEnd).Replace("""""", """")
                End If
            Case Else
                pnlInitialValues.Enabled = False
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Returns its input unchanged; all saved expressions pass through here, so any change to it
    ''' must be undone in UnwrapSVDB.
    ''' </summary>
    Private Function WrapSVDB(ByVal inputString As String) As String
        Return inputString
    End Function

    ''' <summary>
    ''' Returns the expression unchanged and ignores the compositor name.
    ''' </summary>
    Friend Shared Function UnwrapSVDB(ByVal svdbExpr As String, ByVal compositorName As String) As String
        Return svdbExpr
    End Function


    ''' <summary>
    ''' The fixed-value options, like this one, need no typed input, so they disable all three text
    ''' boxes.
    ''' </summary>
    Private Sub rbtnNoSpecialValue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnNoSpecialValue.Click
        txtSVDB.Enabled = False
        txtConstant.Enabled = False
        txtURLParam.Enabled = False
    End Sub
    Private Sub rbtnTodaysDateOnly_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnTodaysDateOnly.Click
        txtSVDB.Enabled = False
        txtConstant.Enabled = False
        txtURLParam.Enabled = False
    End Sub

    Private Sub rbtnTodaysDate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnTodaysDate.Click
        txtSVDB.Enabled = False
        txtConstant.Enabled = False
        txtURLParam.Enabled = False
    End Sub

    Private Sub rbtnLoggedInUserID_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnLoggedInUserID.Click
        txtSVDB.Enabled = False
        txtConstant.Enabled = False
        txtURLParam.Enabled = False
    End Sub

    ''' <summary>
    ''' Enables only the formula box and gives it focus, so the user can start typing straight away.
    ''' </summary>
    Private Sub rbtnCustomFunction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnCustomFunction.Click
        txtSVDB.Enabled = True
        txtConstant.Enabled = False
        txtURLParam.Enabled = False
        txtSVDB.Select()
        txtSVDB.Focus()
        txtSVDB.Select()
    End Sub

    Private Sub rbtnConstant_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnConstant.Click
        txtSVDB.Enabled = False
        txtConstant.Enabled = True
        txtURLParam.Enabled = False
        txtConstant.Select()
        txtConstant.Focus()
        txtConstant.Select()
    End Sub

    Private Sub rbtnURLParam_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnURLParam.Click
        txtSVDB.Enabled = False
        txtConstant.Enabled = False
        txtURLParam.Enabled = True
        txtURLParam.Select()
        txtURLParam.Focus()
        txtURLParam.Select()
    End Sub

    Private Sub pbxCustomFunctionHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbxCustomFunctionHelp.Click
        HelpMenuHandler.ShowHelp(Me, "CustomFunctions")
    End Sub


    Private Sub pbxURLQueryStringHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbxURLQueryStringHelp.Click
        HelpMenuHandler.ShowHelp(Me, "UsingURLParameters")
    End Sub


    ''' <summary>
    ''' Select Case True takes the first checked radio button and writes its expression; the base
    ''' save then runs in every case, including when a message box reports that the input was
    ''' ignored.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
        Dim errMesg As String = Nothing
        Select Case True
            Case rbtnNoSpecialValue.Checked
                ' Clears the initial value; SaveData is left as it was.
                RemovePassthrough(TEXT_PARAM_NAME)
                RemovePassthrough("LoadData")

            Case rbtnTodaysDateOnly.Checked
                SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(PARAM_TODAYS_DATE_ONLY), False)
                ' Each value that is set also sets LoadData false and SaveData true.
                SetPassthrough("LoadData", Boolean.FalseString, True)
                SetPassthrough("SaveData", Boolean.TrueString, True)

            Case rbtnTodaysDate.Checked
                SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(PARAM_TODAYS_DATE), False)
                SetPassthrough("LoadData", Boolean.FalseString, True)
                SetPassthrough("SaveData", Boolean.TrueString, True)

            Case rbtnLoggedInUserID.Checked
                ' Picks the fragment for the generated language; if the language is neither C# nor
                ' VB, only LoadData and SaveData are written.
                If GalvaVik.Designer.ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp Then
                    SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(PARAM_LOGGEDIN_USERID_CS), False)
                ElseIf GalvaVik.Designer.ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.VB Then
                    SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(PARAM_LOGGEDIN_USERID_VB), False)
                End If
                SetPassthrough("LoadData", Boolean.FalseString, True)
                SetPassthrough("SaveData", Boolean.TrueString, True)

            Case rbtnCustomFunction.Checked
                If txtSVDB.Text <> "" Then
                    ' Doubles the quotes in the formula and wraps it as EvaluateForumla("...")
                    ' ending in "), the exact shape that load strips back off.
                    SetPassthrough(TEXT_PARAM_NAME, "EvaluateForumla(""" + WrapSVDB(txtSVDB.Text).Replace("""", """""") + PARAM_REQUEST_QUERYSTRING_END_VB, False)
                    SetPassthrough("LoadData", Boolean.FalseString, True)
                    SetPassthrough("SaveData", Boolean.TrueString, True)
                Else
                    ' With an empty formula nothing is written, so any earlier passthrough values
                    ' stay in place.
                    Windows.Forms.MessageBox.Show("""Custom Function"" initial value ignored, no Custom Function entered.", """Set Initial Value To Custom Function"" ignored", Windows.Forms.MessageBoxButtons.OK)
                End If

            Case rbtnConstant.Checked
                If txtConstant.Text <> "" Then
                    ' Checks the constant against the column's type, using the table's database
                    ' connection, before anything is stored.
                    If FilterClauseEditor.ValidateConstant(errMesg, rbtnConstant, txtConstant, GetAttribute("Table"), GetAttribute("Field"), Designer.BinderUtils.GetDBConnectionNameFromGivenTable(GetAttribute("Table")), Nothing) Then
                        ' Quotes are doubled and the text is wrapped in quotes, which is the form
                        ' that the load side recognises by its leading quote.
                        Dim txtConstantText As String = """" + txtConstant.Text.Replace("""", """""") + """"
                        SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(txtConstantText), False)
                        SetPassthrough("LoadData", Boolean.FalseString, True)
                        SetPassthrough("SaveData", Boolean.TrueString, True)
                    Else
                        Windows.Forms.MessageBox.Show("""Constant"" initial value ignored; """ + txtConstant.Text + """ is an invalid value for columns of type """ + CurrentColumnDef.Type + """.", """Set Initial Value To Constant"" ignored", Windows.Forms.MessageBoxButtons.OK)
                    End If
                Else
                    Windows.Forms.MessageBox.Show("""Constant"" initial value ignored, " & _
                          " no constant value entered", """Set Initial Value To Constant"" ignored", _
                           Windows.Forms.MessageBoxButtons.OK)
                End If

            Case rbtnURLParam.Checked
                If txtURLParam.Text <> "" Then
                    ' The URL expression is written only for C# or VB applications; for any other
                    ' language nothing is saved.
                    If GalvaVik.Designer.ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp Then
                        SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(PARAM_REQUEST_QUERYSTRING_START_CS + txtURLParam.Text + PARAM_REQUEST_QUERYSTRING_END_CS), False)
                        SetPassthrough("LoadData", Boolean.FalseString, True)
                        SetPassthrough("SaveData", Boolean.TrueString, True)
                    ElseIf GalvaVik.Designer.ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.VB Then
                        SetPassthrough(TEXT_PARAM_NAME, WrapSVDB(PARAM_REQUEST_QUERYSTRING_START_VB + txtURLParam.Text + PARAM_REQUEST_QUERYSTRING_END_VB), False)
                        SetPassthrough("LoadData", Boolean.FalseString, True)
                        SetPassthrough("SaveData", Boolean.TrueString, True)
                    End If
                Else
                    Windows.Forms.MessageBox.Show("""URL query string"" initial value ignored, no URL query string value entered.", """Set Initial Value To URL param"" ignored", Windows.Forms.MessageBoxButtons.OK)
                End If
        End Select

        MyBase.SaveBindings(deviceSize)


    End Sub


End Class ' InitialValueBinder
#End Region ' END BINDER CODE

#End Region

End Namespace
