Option Strict Off
Option Explicit On
Imports System.Web
Namespace Designer
'************************************************************
'* Name:    HTMLBuilder
'*
'* Purpose: Utility class that provides methods to create
'*          various HTML tags.
'*************************************************************
Class HTMLBuilder

#Region "Common button & text box sizes"
    ''' <summary>
    ''' Held as a String, so any arithmetic on it needs a conversion such as the CInt calls in the
    ''' button builders.
    ''' </summary>
    Friend Const STANDARD_TEXT_BOX_SIZE As String = "55"
    'Common button names used throughout the product.
    Friend Const BTN_ADD = "Add"
    ''' <summary>
    ''' These captions, like BTN_ADD above, serve both as the visible VALUE of buttons and as the
    ''' keys GetImageFilenameWOExtension matches to pick image names, so changing one changes both
    ''' the label and the image lookup. createSubmitButton also compares against BTN_CANCEL and
    ''' BTN_HELP_DIALOG by value to decide default-button and cancel handling.
    ''' </summary>
    Friend Const BTN_BACK = "< Back"
    Friend Const BTN_BIND = "Bind"
    Friend Const BTN_CANCEL = "Cancel"
    Friend Const BTN_CONFIGURE = "Configure"
    Friend Const BTN_CONFIGURE_MENU = "ConfigureMenu"
    Friend Const BTN_CONNECT = "Connect"
    Friend Const BTN_COPY = "Copy"
    Friend Const BTN_DATABASE = "Database"
    Friend Const BTN_DATABASE_MENU = "DatabaseMenu"
    Friend Const BTN_DATABASES = "Databases"
    Friend Const BTN_DELETE = "Delete"
    Friend Const BTN_DISCONNECT = "Disconnect"
    Friend Const BTN_EDIT = "Edit"
    Friend Const BTN_EXPORT = "Export"
    Friend Const BTN_FINISH = "Finish"
    Friend Const BTN_GENERATE = "Generate"
    Friend Const BTN_GENERATE_MENU = "GenerateMenu"
    ''' <summary>
    ''' The toolbar help button and the dialog help button carry different captions: only BTN_HELP
    ''' has an image entry, and only BTN_HELP_DIALOG is left out of default-button selection.
    ''' </summary>
    Friend Const BTN_HELP = "HelpToolbar"
    Friend Const BTN_HELP_DIALOG = "Help"
    Friend Const BTN_HELP_MENU = "HelpMenu"
    Friend Const BTN_IMPORT = "Import"
    Friend Const BTN_IMPORT_MENU = "ImportMenu"
    Friend Const BTN_LINK_TABLES = "Link Tables"
    Friend Const BTN_MENU_BUILDER = "Menu Builder"
    Friend Const BTN_NEXT = "Next >"
    Friend Const BTN_NEW = "New"
    Friend Const BTN_FILE_MENU = "FileMenu"
    Friend Const BTN_OK = "OK"
    Friend Const BTN_OPEN = "Open"
    Friend Const BTN_PAGE_BUILDER = "Page Builder"
    Friend Const BTN_PROPERTIES = "Properties"
    Friend Const BTN_QUERY = "Query"
    Friend Const BTN_REFRESH = "Refresh"
    Friend Const BTN_RESET = "Reset"
    Friend Const BTN_RELINK_TABLES = "Relink Tables"
    Friend Const BTN_REMOVE = "Remove"
    Friend Const BTN_RUN = "Run"
    ''' <summary>
    ''' Shares the run image with BTN_RUN, and createImageLink gives it no swap-image handlers.
    ''' </summary>
    Friend Const BTN_RUN_PROPERTIES = "RunProperties"
    Friend Const BTN_SAVE = "Save"
    Friend Const BTN_SCHEMA = "Schema"
    Friend Const BTN_SEARCH_FOR_CHANGES = "Search for Changes"
    Friend Const BTN_TABLES = "Tables"
    Friend Const BTN_TOOLS_MENU = "ToolsMenu"
    Friend Const BTN_UNDO = "Undo"
    Friend Const BTN_UNLINK_TABLES = "Unlink Tables"

    ''' <summary>
    ''' Menu captions map to the numbered menu_dropdown images in GetImageFilenameWOExtension, in an
    ''' order different from this list: Database is 1, File is 2, Help is 3, Generate is 4, Run is 5
    ''' and Tools is 6.
    ''' </summary>
    Friend Const MNU_FILE = "File Menu"
    Friend Const MNU_DATABASE = "Database Menu"
    Friend Const MNU_GENERATE = "Generate Menu"
    Friend Const MNU_HELP = "Help Menu"
    Friend Const MNU_RUN = "Run Menu"
    Friend Const MNU_TOOLS = "Tools Menu"

    'The name of all action buttons is buttonAction
    Friend Const SUBMIT_BUTTON_NAME = "buttonAction"
#End Region

    '--------------------------------------------------------------------------
    '                          HTML TEMPLATES
    '--------------------------------------------------------------------------
#Region "HTML Templates"
    'NOTE: DO NOT REMOVE THE WIDTH="100%" from the table begin
    '      tags. In Netscape, removing it results in cell padding being
    '      incorrectly set and form buttons being spaced unevenly.
    Friend Const TABLE_BEGIN = "<TABLE BORDER=""0"" CELLPADDING=""0"" CELLSPACING=""0"" WIDTH=""100%"">"
    Friend Const TABLE_END = "</TABLE>"
    ''' <summary>
    ''' In the button templates {0} is the caption, {1} the field name, {2} extra attributes, {3}
    ''' the CSS class and {4} a width that also forms the hover image names; with width 75 the hover
    ''' image is /Designer/Images/button_75_over.gif.
    ''' </summary>
    Friend Const BUTTON = "<INPUT class=""{3}"" onmouseover=""this.style.backgroundImage='url(/Designer/Images/button_{4}_over.gif)'"" onmouseout=""this.style.backgroundImage='url(/Designer/Images/button_{4}_off.gif)'"" TYPE=""BUTTON"" VALUE=""{0}"" NAME=""{1}"" {2}>"
    Friend Const SUBMIT_BUTTON = "<INPUT class=""{3}"" onmouseover=""this.style.backgroundImage='url(/Designer/Images/button_{4}_over.gif)'"" onmouseout=""this.style.backgroundImage='url(/Designer/Images/button_{4}_off.gif)'"" TYPE=""SUBMIT"" VALUE=""{0}"" NAME=""{1}"" {2}>"
    ''' <summary>
    ''' Differs from SUBMIT_BUTTON only in restoring the _default image on mouse-out, so the default
    ''' button keeps its own look after a hover.
    ''' </summary>
    Friend Const SUBMIT_BUTTON_DEFAULT = "<INPUT class=""{3}"" onmouseover=""this.style.backgroundImage='url(/Designer/Images/button_{4}_over.gif)'"" onmouseout=""this.style.backgroundImage='url(/Designer/Images/button_{4}_default.gif)'"" TYPE=""SUBMIT"" VALUE=""{0}"" NAME=""{1}"" {2}>"
    ''' <summary>
    ''' The slots shift up by one compared with the other buttons because {0} is the image source,
    ''' leaving the class in {4} and the image width in {5}.
    ''' </summary>
    Friend Const IMAGE_BUTTON = "<INPUT class=""{4}"" onmouseover=""this.style.backgroundImage='url(/Designer/Images/button_{5}_over.gif)'"" onmouseout=""this.style.backgroundImage='url(/Designer/Images/button_{5}_off.gif)'"" TYPE=""IMAGE"" SRC=""{0}"" VALUE=""{1}"" NAME=""{2}"" {3}>"
    ''' <summary>
    ''' {0} becomes the anchor ID, {4} the image NAME and {5} its SRC; createImageLink fills {4}
    ''' with the image base name rather than the link name.
    ''' </summary>
    Friend Const IMAGE_LINK = "<A ID=""{0}"" HREF=""{1}"" TARGET=""{2}"" {3}><IMG NAME=""{4}"" SRC=""{5}"" BORDER=""0""></A>"
    Friend Const HIDDEN = "<INPUT TYPE=""HIDDEN"" NAME=""{0}"" VALUE=""{1}"">"
    ''' <summary>
    ''' The only text box template without MAXLENGTH; createTextBox uses it.
    ''' </summary>
    Friend Const ORIGINAL_TEXTBOX = "<INPUT TYPE=""TEXT"" NAME=""{0}"" VALUE=""{1}"" SIZE=""{2}"" {3}>"
    ''' <summary>
    ''' NORMAL, FILE and PASSWORD text boxes share one slot layout ({0} name, {1} value, {2} size,
    ''' {3} max length, {4} extra attributes), which is what lets _createTB fill any of them.
    ''' </summary>
    Friend Const NORMAL_TEXTBOX = "<INPUT TYPE=""TEXT"" NAME=""{0}"" VALUE=""{1}"" SIZE=""{2}"" MAXLENGTH=""{3}"" {4}>"
    Friend Const FILE_TEXTBOX = "<INPUT TYPE=""file"" NAME=""{0}"" VALUE=""{1}"" SIZE=""{2}"" MAXLENGTH=""{3}"" {4}>"
    Friend Const PASSWORD_TEXTBOX = "<INPUT TYPE=""PASSWORD"" NAME=""{0}"" VALUE=""{1}"" SIZE=""{2}"" MAXLENGTH=""{3}"" {4}>"
    ''' <summary>
    ''' The content slot {3} sits between the tags while extra attributes go in {4}, so the argument
    ''' order differs from the visual order.
    ''' </summary>
    Friend Const TEXTAREA = "<TEXTAREA NAME=""{0}"" COLS=""{1}"" ROWS=""{2}"" {4}>{3}</TEXTAREA>"
    ''' <summary>
    ''' {2} is either MULTIPLE or empty and {3} carries extra attributes such as disabled or
    ''' accesskey.
    ''' </summary>
    Friend Const DROPDOWN_BEGIN = "<SELECT NAME=""{0}"" SIZE=""{1}"" {2} {3}>"
    Friend Const DROPDOWN_END = "</SELECT>"
    Friend Const DROPDOWN_OPTION = "<OPTION VALUE=""{0}"" {2}>{1}</OPTION>"
    ''' <summary>
    ''' For both radio and check box {2} is CHECKED or empty and {3} carries the extra attributes.
    ''' </summary>
    Friend Const RADIOBUTTON = "<INPUT TYPE=""RADIO"" NAME=""{0}"" VALUE=""{1}"" {2} {3}>"
    Friend Const CHECKBOX = "<INPUT TYPE=""CHECKBOX"" NAME=""{0}"" VALUE=""{1}"" {2} {3}>"
    ''' <summary>
    ''' {3} and {4} receive literal braces at format time, because braces written directly in a
    ''' format string would be read as placeholders. The visible box has no NAME, so only the hidden
    ''' field {0} is posted; the onclick keeps that hidden value at True or False, and {2} supplies
    ''' its starting value.
    ''' </summary>
    Friend Const REALCHECKBOX = "<INPUT TYPE=""CHECKBOX"" ONCLICK=""if (this.checked) {3} this.form.{0}.value = 'True'; {4} else {3} this.form.{0}.value = 'False'; {4}"" {1} {5}>" + _
                                "<INPUT TYPE=""HIDDEN"" NAME=""{0}"" VALUE=""{2}"">"
    ''' <summary>
    ''' Boolean values travel as these exact strings; comparisons against YES use the default binary
    ''' compare, so "true" in lower case counts as unchecked.
    ''' </summary>
    Friend Const YES = "True"
    Friend Const NO = "False"
#End Region

#Region "Paint Mode Enum"
    ''' <summary>
    ''' Every builder takes one of these states. HIDDEN usually yields no control markup,
    ''' DISPLAY_ONLY shows the value as encoded text (check boxes and radio buttons instead render
    ''' disabled inputs), DISABLED adds a disabled attribute, and only ENABLED controls can request
    ''' focus or become the default button.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Friend Enum controlState
        HIDDEN = 0         'Control does not appear
        DISPLAY_ONLY = 1   'Control is not a form element--just appears as text
        DISABLED = 2       'Control is disabled
        ENABLED = 3        'Control is enabled
    End Enum
#End Region

#Region "Member variables"
    'Used for separating parts of buttons with disjoint names.
    Friend Const BUTTON_SEPARATOR_DELIMITER = "."

    'Macros for specifying whether a control is disabled
    Private Const DISABLED_CTRL As String = " disabled"
    ''' <summary>
    ''' Used for text boxes, text areas, drop-downs and image links, where it also greys the
    ''' background; check boxes, radio buttons and plain buttons get DISABLED_CTRL instead.
    ''' </summary>
    Private Const DISABLED_FIELD As String = " disabled style=""background='#dddddd';"""

    'This constant is used when a field is not focused
    Friend Const NO_FOCUS As String = "<<UNKNOWN>>"

    ''' <summary>
    ''' Setting this to False makes createFieldLabel skip key selection entirely, so labels are
    ''' plain encoded text and no control receives an accesskey.
    ''' </summary>
    Private Const ACCESS_KEYS_ON As Boolean = True
    'For why . and , are allowed as access characters, see tickets 1881, 1893
    Private Const ALLOWED_ACCESS_KEYS As String = _
                                        "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890.,"

    'The following access keys are reserved in our projects
    Private Const RESERVED_ACCESS_KEYS As String = "ADEFHTV"
    ''' <summary>
    ''' Handoff between a label and the control after it: createFieldLabel sets it, or clears it
    ''' when no key was found, and the next builder that reads it adds an accesskey attribute and
    ''' empties it. Submit, menu and image buttons, image links and hidden fields do not read it, so
    ''' after those calls the key still waits for a later control.
    ''' </summary>
    Private Shared lastAccessKey As String = ""
    ''' <summary>
    ''' Grows by one character for each label that picks a key, so each key goes to at most one
    ''' label per page; it starts as the reserved set and reset returns it there.
    ''' </summary>
    Private Shared usedAccessKeys As String = RESERVED_ACCESS_KEYS

    'This field holds the name of the field to focus on. It gets set by
    'a call to SetFocus()
    Private Shared focusFieldValue As String = ""
    ''' <summary>
    ''' Together with focusIsEntryField, records how the focused field was addressed and whether its
    ''' text should be selected, so GetFocus can rebuild the same statements later.
    ''' </summary>
    Private Shared focusIndex As Integer = -1
    Private Shared focusIsEntryField As Boolean = False

    'Will be incremented whenever createSubmitButton is called and value
    'is anything other than HTMLBuilder.BTN_CANCEL or BTN_HELP_DIALOG
    'Used to determine whether a button should be rendered as a default action button
    'Updated by createSubmitButton, createWizardButtons and createOKCancelButtons
    Friend Shared numberOfNonCancelButtons As Integer = 0

    'Keeps track of number of action buttons
    Private Shared actionButtonIndex As Integer = -1

    Friend Shared encoder As New HttpUtility
#End Region

#Region "Public Properties & Subroutines"

    ' Use built-in encode/decode functions...
    Friend Shared Function HTMLEncode(ByVal text As String) As String
        ' Encoding runs first, so the & of the added &nbsp; is not itself encoded. Runs of spaces
        ' survive in element text; for example, "a  b" becomes "a&nbsp;&nbsp;b".
        Dim newText As String = HttpUtility.HtmlEncode(text)
        newText = newText.Replace(" ", "&nbsp;")
        Return newText
    End Function

    Friend Shared Function HTMLDecode(ByVal text As String) As String
        ' The reverse of HTMLEncode, in the reverse order: &nbsp; back to a space, then the
        ' standard decode.
        Dim newText As String = text.Replace("&nbsp;", " ")
        Return HttpUtility.HtmlDecode(newText)
    End Function

    ''' <summary>
    ''' No &amp;nbsp; substitution for attribute values: a browser decodes &amp;nbsp; to a
    ''' non-breaking space character, so a posted value would no longer equal the original text.
    ''' </summary>
    Friend Shared Function HTMLAttributeEncode(ByVal text As String) As String
        Return HttpUtility.HtmlEncode(text)
    End Function

    Friend Shared Function HTMLAttributeDecode(ByVal text As String) As String
        Return HttpUtility.HtmlDecode(text)
    End Function

    ''' <summary>
    ''' An empty value lets the next enabled control that asks for focus claim it, a preset name
    ''' restricts the focus script to that control, and NO_FOCUS suppresses focus scripts
    ''' altogether. reset leaves this value unchanged.
    ''' </summary>
    Friend Shared Property focusField() As String
        Get
            Return focusFieldValue
        End Get
        Set(ByVal Value As String)
            focusFieldValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Clears the per-page state so keys, default-button selection and action-button counting start
    ''' over; lastAccessKey and focusField are not touched here.
    ''' </summary>
    Friend Shared Sub reset()
        usedAccessKeys = RESERVED_ACCESS_KEYS
        focusIndex = -1
        focusIsEntryField = False
        actionButtonIndex = -1
        numberOfNonCancelButtons = 0
    End Sub

    ''' <summary>
    ''' Scans name from left to right for the first character that is in the allowed set and not yet
    ''' used, underlines it and records it as the pending access key. Example with a fresh key set:
    ''' "Database Name" skips D, A, T and A (all reserved), picks b, and returns
    ''' "Data&lt;u&gt;b&lt;/u&gt;ase&amp;nbsp;Name" with B pending for the next control.
    ''' </summary>
    Friend Shared Function createFieldLabel(ByVal name As String, Optional ByVal mnemonic As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""
        Dim index As Integer = -1
        Dim ctr As Integer
        Dim ch As String
        ' A HIDDEN label returns before lastAccessKey is cleared, so a key left pending by an
        ' earlier label survives.
        If (state = controlState.HIDDEN) Then
            Return ""
        End If
        ' Cleared first so that a label which finds no key does not hand the previous label's key
        ' to its own control.
        lastAccessKey = ""
        If ((state = controlState.ENABLED) And ACCESS_KEYS_ON) Then
            For ctr = 0 To name.Length - 1
                ch = name.Substring(ctr, 1)
                ' Both sets hold upper-case characters, so the candidate is upper-cased before
                ' each lookup and lower-case letters in the name still qualify.
                If (usedAccessKeys.IndexOf(ch.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) < 0 And ALLOWED_ACCESS_KEYS.IndexOf(ch.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0) Then
                    ' An empty mnemonic accepts the first free allowed character; otherwise only a
                    ' character equal to the mnemonic, ignoring case, qualifies. If that letter is
                    ' already taken the label gets no key at all rather than another letter, and a
                    ' mnemonic longer than one character never matches.
                    If (mnemonic = "" Or mnemonic.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = ch.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                        index = ctr
                        lastAccessKey = ch.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                        usedAccessKeys &= lastAccessKey
                        Exit For
                    End If
                End If
            Next ctr
        End If
        ' index stays -1 when the state is not ENABLED, when access keys are off, or when no
        ' character qualified; the whole name is then encoded as-is.
        If (index = -1) Then
            retval &= HTMLEncode((name))
        Else
            ' The underlined character always comes from the allowed set of letters, digits,
            ' period and comma, so encoding leaves it unchanged.
            retval &= HTMLEncode((name.Substring(0, index))) & "<u>" & HTMLAttributeEncode((name.Substring(index, 1))) & "</u>" & HTMLEncode((name.Substring(index + 1)))
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Renders one check box whose VALUE is myValue and which is checked when myValue equals value,
    ''' so several boxes sharing a name can each be compared with the same current value.
    ''' DISPLAY_ONLY and DISABLED both produce a disabled input rather than text.
    ''' </summary>
    Friend Shared Function createCheckBox2(ByVal value As String,
                                           ByVal name As String,
                                           ByVal myValue As String,
                                           Optional ByVal misc As String = "",
                                           Optional ByVal state As controlState = controlState.ENABLED
                                           ) As String
        Dim retVal As String = ""

        If value Is Nothing Then
            value = ""
        End If

        ' Consumes the key chosen by the preceding createFieldLabel call so it reaches only this
        ' one control.
        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY, controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISPLAY_ONLY Or state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                End If

                retVal &= String.Format(CHECKBOX,
                                        HTMLAttributeEncode(name),
                                        HTMLAttributeEncode(myValue),
                                        CType(IIf((myValue = value), "CHECKED", ""), String),
                                        misc
                                        )
        End Select
        ' Names containing an asterisk never request focus; otherwise an enabled box may claim it
        ' through SetFocus.
        If state = controlState.ENABLED And name.IndexOf("*") < 0 Then
            retVal &= SetFocus(name)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Renders a single radio button, checked when myValue equals value, with null inputs treated
    ''' as empty strings. Unlike most builders it never requests focus, so a group of radios can be
    ''' built without one of them claiming the page focus.
    ''' </summary>
    Friend Shared Function createRadio(ByVal value As String, ByVal name As String, ByVal myValue As String, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String

        Dim retval As String = ""

        If value Is Nothing Then
            value = ""
        End If
        If myValue Is Nothing Then
            myValue = ""
        End If

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY, controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISPLAY_ONLY Or state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                End If

                retval &= String.Format(
                                        RADIOBUTTON,
                                        HTMLAttributeEncode(name),
                                        HTMLAttributeEncode(myValue),
                                        CType(IIf((myValue = value), "CHECKED", ""), String),
                                        misc
                                        )
            ' Any state outside the enum produces no markup.
            Case Else
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Single-value drop-down. DISPLAY_ONLY shows only the display text of the option matching
    ''' value; DISABLED and ENABLED build a SELECT and let each OptionValuePair render its own
    ''' OPTION through toHTML. A null valueOptions gives an empty SELECT, and only ENABLED requests
    ''' focus.
    ''' </summary>
    Friend Shared Function createDropDown(ByVal value As String, ByVal name As String, ByVal size As Integer, ByVal multiSelect As Boolean, ByVal valueOptions As OptionValuePair(), Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""
        Dim pair As OptionValuePair
        Dim foundIt As Boolean

        If value Is Nothing Then
            value = ""
        End If

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If

        ' The placeholder anchor is written before the state is examined, so even HIDDEN and
        ' DISPLAY_ONLY output contain it; getFormSubmitDirective builds its scroll target from the
        ' same name plus "PlaceHolder".
        retval += "<a id=""" & name & "PlaceHolder"" style=""position:relative"" />"

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                ' The first option whose value equals value supplies the text; if none match, only
                ' the placeholder anchor is returned.
                If Not valueOptions Is Nothing Then
                    For Each pair In valueOptions
                        If Not pair Is Nothing Then
                            If pair.value = value Then
                                retval &= HTMLEncode((pair.display))
                                Exit For
                            End If
                        End If
                    Next pair
                End If
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_FIELD
                End If

                retval &= String.Format(DROPDOWN_BEGIN,
                                        HTMLAttributeEncode(name),
                                        size,
                                        CType(IIf(multiSelect, "MULTIPLE", ""), String),
                                        misc
                                        )

                If Not valueOptions Is Nothing Then
                    foundIt = False
                    For Each pair In valueOptions
                        If Not pair Is Nothing Then
                            ' Once a match has been found, a different fixed string is passed to
                            ' toHTML in place of value, so options after the first match receive a
                            ' value unlike their own; with two options both valued "1" and value
                            ' "1", only the first is handed "1".
                            retval &= pair.toHTML(CType(IIf(foundIt, "fsakfsadghhsadfkdjfkoeriewioreiasaghsj87das", value), String), multiSelect)
                            If pair.value = value Then
                                foundIt = True
                            End If
                        End If
                    Next pair
                End If

                retval &= DROPDOWN_END
        End Select
        ' Focus is requested by the plain name, so the script addresses document.myForm.name.
        If state = controlState.ENABLED Then
            retval &= SetFocus(name)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Multi-selection drop-down: the SELECT is always MULTIPLE, and values lists every chosen
    ''' option. DISPLAY_ONLY shows only the first option found in values, and a null values array
    ''' counts as nothing chosen.
    ''' </summary>
    Friend Shared Function createDropDown(
                        ByVal values As String(),
                        ByVal name As String,
                        ByVal size As Integer,
                        ByVal valueOptions As OptionValuePair(),
                        Optional ByVal misc As String = "",
                        Optional ByVal state As controlState = controlState.ENABLED) As String

        Dim retval As String = ""
        Dim pair As OptionValuePair

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If

        retval += "<a id=""" & name & "PlaceHolder"" style=""position:relative"" />"

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                If Not valueOptions Is Nothing Then
                    For Each pair In valueOptions
                        ' Options are walked in their own order, so the text shown is that of the
                        ' earliest option in valueOptions whose value appears anywhere in values.
                        If Not pair Is Nothing AndAlso Not values Is Nothing Then
                            If Array.IndexOf(values, pair.value) >= 0 Then
                                retval &= HTMLEncode((pair.display))
                                Exit For
                            End If
                        End If
                    Next pair
                End If
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_FIELD
                End If

                retval &= String.Format(DROPDOWN_BEGIN,
                                        HTMLAttributeEncode(name),
                                        size,
                                        "MULTIPLE",
                                        misc
                                        )

                Dim thisVal As String
                If Not valueOptions Is Nothing Then
                    For Each pair In valueOptions
                        If Not pair Is Nothing Then
                            thisVal = ""
                            ' Each option is handed its own value when it is among values and an
                            ' empty string otherwise, so toHTML receives a matching value only for
                            ' chosen options; for values {"b","c"} and options a, b, c, toHTML
                            ' gets "", "b" and "c".
                            If Not values Is Nothing AndAlso Array.IndexOf(values, pair.value) >= 0 Then
                                thisVal = pair.value
                            End If
                            retval &= pair.toHTML(thisVal, True)
                        End If
                    Next pair
                End If

                retval &= DROPDOWN_END
        End Select
        If state = controlState.ENABLED Then
            retval &= SetFocus(name)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' A maximumSize of 0 means "same as visible": visibleSize 40 with no maximum yields SIZE="40"
    ''' MAXLENGTH="40". Rendering, access key and focus handling are shared with the other boxes
    ''' through _createTB.
    ''' </summary>
    Friend Shared Function createNormalTextBox(ByVal value As String, ByVal name As String, ByVal visibleSize As Integer, Optional ByVal maximumSize As Integer = 0, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        If maximumSize = 0 Then
            maximumSize = visibleSize
        End If
        Return _createTB(NORMAL_TEXTBOX, value, name, visibleSize, maximumSize, misc, state)
    End Function

    ''' <summary>
    ''' Same size rule as createNormalTextBox, using the file input template.
    ''' </summary>
    Friend Shared Function createFileTextBox(ByVal value As String, ByVal name As String, ByVal visibleSize As Integer, Optional ByVal maximumSize As Integer = 0, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        If maximumSize = 0 Then
            maximumSize = visibleSize
        End If
        Return _createTB(FILE_TEXTBOX, value, name, visibleSize, maximumSize, misc, state)
    End Function

    ''' <summary>
    ''' Same size rule as createNormalTextBox, using the password input template.
    ''' </summary>
    Friend Shared Function createPasswordTextBox(ByVal value As String, ByVal name As String, ByVal visibleSize As Integer, Optional ByVal maximumSize As Integer = 0, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        If maximumSize = 0 Then
            maximumSize = visibleSize
        End If
        Return _createTB(PASSWORD_TEXTBOX, value, name, visibleSize, maximumSize, misc, state)
    End Function

    ''' <summary>
    ''' DISPLAY_ONLY shows the encoded value as text; DISABLED and ENABLED build a TEXTAREA with the
    ''' encoded value as its content. An enabled area asks for focus as an entry field, so the
    ''' script also selects its text.
    ''' </summary>
    Friend Shared Function createTextArea(ByVal value As String, ByVal name As String, ByVal cols As Integer, ByVal rows As Integer, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""

        If value Is Nothing Then
            value = ""
        End If

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_FIELD
                End If

                ' cols and rows fill {1} and {2}, the encoded value {3} and the extra attributes
                ' {4}.
                retval &= String.Format(
                                        TEXTAREA,
                                        HTMLAttributeEncode(name),
                                        cols,
                                        rows,
                                        HTMLEncode(value),
                                        misc
                                        )
        End Select
        If state = controlState.ENABLED Then
            retval &= SetFocus(name, -1, True)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' The state argument is not consulted: the hidden input is emitted in every state, the pending
    ''' access key is left alone and no focus is requested.
    ''' </summary>
    Friend Shared Function createHidden(ByVal value As String, ByVal name As String, Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""
        If value Is Nothing Then
            value = ""
        End If
        retval &= String.Format(HIDDEN, HTMLAttributeEncode(name), HTMLAttributeEncode(value))
        Return retval
    End Function

    ''' <summary>
    ''' Lays out OK, Cancel and Help in one table row. OK and Cancel share the given name, so the
    ''' server tells them apart by VALUE. OK comes first in the markup, so after reset an enabled OK
    ''' becomes the default button; Cancel and Help are excluded from that selection.
    ''' </summary>
    Friend Shared Function createOKCancelButtons(Optional ByVal name As String = SUBMIT_BUTTON_NAME, Optional ByVal cancelMisc As String = "", Optional ByVal OKMisc As String = "", Optional ByVal cancelState As controlState = controlState.ENABLED, Optional ByVal OKState As controlState = controlState.ENABLED, Optional ByVal helpState As controlState = controlState.ENABLED) As String
        Dim retval As String = ""

        retval &= "<table cellpadding=""0"" cellspacing=""0"" width=""100%""><tr>"
        retval &= "<td width=""0"" align=""left"">" & createSubmitButton(BTN_OK, name, OKMisc, OKState) & "&nbsp;</td>"
        retval &= "<td width=""0"" align=""left"">" & createSubmitButton(BTN_CANCEL, name, cancelMisc, cancelState) & "&nbsp;</td>"
        ' Help always uses the shared action name and its onclick returns false, so pressing it
        ' opens online help without submitting the form.
        retval &= "<td width=""100%"" align=""left"">" & createSubmitButton(BTN_HELP_DIALOG, SUBMIT_BUTTON_NAME, " onclick=""JavaScript:top.invokeOnlineHelp();return false;"" TABINDEX=""3"" ", helpState) & "&nbsp;&nbsp;</td>"
        retval &= "</tr></table>"

        Return retval
    End Function

    ''' <summary>
    ''' Builds the Back, Next, Finish, Cancel and Help buttons of a wizard page, all named with the
    ''' shared action name and told apart by caption. Next is emitted first and Back last, so with
    ''' default states Next becomes the default button; if Next is disabled, Finish takes that role,
    ''' and Back only if both are not enabled.
    ''' </summary>
    Friend Shared Function createWizardButtons(Optional ByVal misc As String = "", Optional ByVal cancelState As controlState = controlState.ENABLED, Optional ByVal backState As controlState = controlState.ENABLED, Optional ByVal nextState As controlState = controlState.ENABLED, Optional ByVal finishState As controlState = controlState.ENABLED, Optional ByVal helpState As controlState = controlState.ENABLED) As String
        Dim retval As String = ""

        retval &= "<table border=""0"" cellpadding=""0"" align=""left"" cellspacing=""0"" width=""100%""><tr width=""100%"">"
        ' Back sits in the second row under this empty leading cell, while the other buttons span
        ' both rows and align to the bottom, so all five end up along the bottom edge.
        retval &= "<td colspan=""5"" width=""10""></td>"
        retval &= "<td rowspan=""2"" width=""10"" align=""left"" valign=""bottom"">" & createSubmitButton(BTN_NEXT, SUBMIT_BUTTON_NAME, misc & " TABINDEX=""1"" ", nextState) & "&nbsp;</td>"
        retval &= "<td rowspan=""2"" width=""10"" align=""left"" valign=""bottom"">&nbsp;" & createSubmitButton(BTN_FINISH, SUBMIT_BUTTON_NAME, misc & " TABINDEX=""2"" ", finishState) & "&nbsp;</td>"
        retval &= "<td rowspan=""2"" width=""10"" align=""left"" valign=""bottom"">&nbsp;" & createSubmitButton(BTN_CANCEL, SUBMIT_BUTTON_NAME, misc & " TABINDEX=""3"" ", cancelState) & "&nbsp;</td>"
        ' Unlike the OK/Cancel version, this onclick returns whatever top.invokeOnlineHelp
        ' returns, so that function decides whether the form submits.
        retval &= "<td rowspan=""2"" width=""100%"" align=""left"" valign=""bottom"">&nbsp;" & createSubmitButton(BTN_HELP_DIALOG, SUBMIT_BUTTON_NAME, " onclick=""JavaScript:return top.invokeOnlineHelp();return false;"" TABINDEX=""3"" ", helpState) & "</td>"
        retval &= "</tr><tr>"
        retval &= "<td width=""10"" align=""left"" valign=""bottom"">" & createSubmitButton(BTN_BACK, SUBMIT_BUTTON_NAME, misc & " TABINDEX=""4"" ", backState) & "</td>"
        retval &= "<td></td>"
        retval &= "<td></td>"
        retval &= "<td></td>"
        retval &= "<td></td>"
        retval &= "</tr></table>"

        Return retval
    End Function

    ''' <summary>
    ''' Builds a submit button whose class and image set depend on caption length, default-button
    ''' status and state. Cancel gets a close-dialog handler, and the first enabled non-Cancel,
    ''' non-Help button since reset becomes the default button. The caption and name are
    ''' attribute-encoded; misc is inserted as given.
    ''' </summary>
    Friend Shared Function createSubmitButton(ByVal value As String, Optional ByVal name As String = SUBMIT_BUTTON_NAME, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""
        Dim className As String
        Dim buttonHTML As String

        Dim textCountLimit = 5
        Dim standardButtonWidth = 75
        Dim textBoxSize = STANDARD_TEXT_BOX_SIZE
        Dim buttonWidth = standardButtonWidth

        'NOTE!: the menu system expects that this code generates buttons
        'in just this form, if you change it, you'll need to make
        'comensurate changes to the code in MenuBuilder.popupEvents

        'NOTE: All action buttons must have unique names so that we can
        'determine which one was pressed when handling FormSubmit on server.
        'At the same time, we need to preserve the names of all buttons (to
        'facilitate updating the view when client-side javascriptobjects are
        'made the source of events.
        If value Is Nothing Then
            value = ""
        End If

        'The button text box is sized roughly according to the length
        'of the button text, mostly when the text is longer than
        'the textCountLimit length.
        If value.Length > textCountLimit Then
            textBoxSize = CType((((value.Length / 10) + (0.5 + (0.15 * value.Length / textCountLimit))) * CInt(STANDARD_TEXT_BOX_SIZE)), String)
        End If

        className = "button_medium"
        buttonHTML = SUBMIT_BUTTON

        ' Captions over 12 characters switch to the large style and width 125; "Search for
        ' Changes" (18 characters) becomes class button_large with hover image
        ' button_125_over.gif, while "Finish" stays button_medium at width 75.
        If value.Length > 12 Then
            className = "button_large"
            buttonWidth = 125
        End If

        'To mark a button as the default button, it must have type="SUBMIT"
        '   and class="button..._default".
        'To engage the default-ness we need to be sure there is *only* one
        '   default-class button, and it is the first control in the document
        '   that is a submit button.
        'For now, we only open this check for the Wizard standard buttons,
        '   that are identified by their names: BTN_*.
        If Not value = BTN_CANCEL And
           Not value = BTN_HELP_DIALOG And
           numberOfNonCancelButtons = 0 And
           Not state = HTMLBuilder.controlState.HIDDEN And
           Not state = HTMLBuilder.controlState.DISPLAY_ONLY And
           Not state = HTMLBuilder.controlState.DISABLED Then
            ' For this button to be marked as the default control, it must be ENABLED,
            ' or else MSHTML will assign the default button to the first *enabled* submit button,
            ' which is not what we want.
            ' If no button is marked as the default button, MSHTML will assign it to
            ' the first (enabled) submit button.
            ' This may seem a little round about but it must be done in this was to
            ' accomodate 2 cases:
            '   1. The Cancel button is pressed: we want to find the first submit button
            '       that is enabled and assign the default button to it.
            '       However, if the Cancel button is disabled when bringing up a dialog
            '       (Add Site is the only dialog that does this) the next submit button
            '       becomes the default button.
            '   2. When the Cancel button is marked as the default button, we "fall back"
            '       on MSHTML to assign defaultness to the first *enabled* submit button.

            numberOfNonCancelButtons += 1
            ' Example: after reset, createOKCancelButtons with all buttons enabled gives OK the
            ' class button_medium_default and the default template, while Cancel and Help stay
            ' button_medium; a later Next button stays plain because the counter is already 1.
            className &= "_default"
            buttonHTML = SUBMIT_BUTTON_DEFAULT
        End If

        ' The onclick closes the dialog through top.ExitDialogWindow and returns false, so the
        ' submit type does not post the form.
        If value = BTN_CANCEL Then
            misc &= " onclick=""JavaScript:top.ExitDialogWindow();return false;"""
        End If

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                ' A disabled button gets a _disabled class, for example button_large_disabled,
                ' with any _default suffix removed first so the two suffixes never combine.
                If state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL

                    'replace the _default part of class, if any
                    className = className.Replace("_default", "")
                    className &= "_disabled"
                End If

                ' buttonWidth fills {4}, which the template uses both for its hover image names,
                ' so it must match an existing button_<width>_over.gif and button_<width>_off.gif
                ' pair.
                retval &= String.Format(buttonHTML,
                                        HTMLAttributeEncode(value),
                                        HTMLAttributeEncode(name),
                                        misc,
                                        className,
                                        buttonWidth
                                        )
        End Select

        ' Counts every call that uses the shared action name, in any state including HIDDEN,
        ' starting from the -1 set by reset.
        If name = SUBMIT_BUTTON_NAME Then
            actionButtonIndex += 1
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Submit button for menus: the same template as createSubmitButton but always the medium class
    ''' and width 75 whatever the caption length, never the default button, with no Cancel handler
    ''' and no change to the action-button count or the pending access key.
    ''' </summary>
    Friend Shared Function createMenuButton(ByVal value As String, Optional ByVal name As String = SUBMIT_BUTTON_NAME, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim className As String
        Dim retval As String = ""

        Dim textCountLimit = 5
        Dim standardButtonWidth = 75
        Dim textBoxSize = STANDARD_TEXT_BOX_SIZE
        Dim buttonWidth = standardButtonWidth

        'NOTE!: the menu system expects that this code generates buttons
        'in just this form, if you change it, you'll need to make
        'comensurate changes to the code in MenuBuilder.popupEvents

        'NOTE: All action buttons must have unique names so that we can
        'determine which one was pressed when handling FormSubmit on server.
        'At the same time, we need to preserve the names of all buttons (to
        'facilitate updating the view when client-side javascriptobjects are
        'made the source of events.

        If value Is Nothing Then
            value = ""
        End If

        'The button text box is sized roughly according to the length
        'of the button text, mostly when the text is longer than
        'the textCountLimit length.
        If value.Length > textCountLimit Then
            textBoxSize = CType((((value.Length / 10) + (0.5 + (0.15 * value.Length / textCountLimit))) * CInt(STANDARD_TEXT_BOX_SIZE)), String)
        End If

        className = "button_medium"

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                    ' The class is set outright rather than suffixed, so the disabled menu button
                    ' is always button_medium_disabled.
                    className = "button_medium_disabled"
                End If

                retval &= String.Format(SUBMIT_BUTTON,
                                        HTMLAttributeEncode(value),
                                        HTMLAttributeEncode(name),
                                        misc,
                                        className,
                                        buttonWidth
                                        )
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Plain TYPE=BUTTON input that does not submit the form, always medium style and width 75;
    ''' unlike the submit builders it consumes the pending access key.
    ''' </summary>
    Friend Shared Function createButton(ByVal value As String, ByVal name As String, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""
        Dim buttonWidth = 75

        If value Is Nothing Then
            value = ""
        End If

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If
        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                End If

                retval &= String.Format(BUTTON,
                                        HTMLAttributeEncode(value),
                                        HTMLAttributeEncode(name),
                                        misc,
                                        "button_medium",
                                        buttonWidth
                                        )
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Maps a button or menu caption to the base name of its image files, for example "Add" to
    ''' button_add, which callers extend with _off.gif. Captions with no case, such as Save, Undo or
    ''' Help, yield an empty string.
    ''' </summary>
    Private Shared Function GetImageFilenameWOExtension(ByVal imageName As String) As String
        Dim retval As String = ""
        ' ADD ACTION:
        ' For new button:
        ' Add entry to constants list
        ' Add new if clause
        ' add new blickers button_xxxxxx_off/over.gif
        ' add/modify entry in Designer/images/sprites/GenericButtonStyles.css
        ' DONE.
        Select Case imageName
            Case BTN_ADD
                retval &= "button_add"
            Case BTN_BACK
                retval &= "button_back"
            Case BTN_BIND
                retval &= "button_bind"
            Case BTN_CANCEL
                retval &= "button_cancel"
            Case BTN_CONFIGURE
                retval &= "button_config"
            Case BTN_CONFIGURE_MENU
                retval &= "button_config_menu"
            Case BTN_CONNECT
                retval &= "button_connect"
            Case BTN_COPY
                retval &= "button_copy"
            Case BTN_DATABASE
                retval &= "button_adddb"
            Case BTN_DATABASE_MENU
                retval &= "button_database_menu"
            Case BTN_DATABASES
                retval &= "button_databases"
            Case BTN_DELETE
                retval &= "button_delete"
            Case BTN_DISCONNECT
                retval &= "button_disconnect"
            Case BTN_EDIT
                retval &= "button_edit"
            Case BTN_EXPORT
                retval &= "button_export"
            Case BTN_FILE_MENU
                retval &= "button_file_menu"
            Case BTN_FINISH
                retval &= "button_finish"
            Case BTN_GENERATE_MENU
                retval &= "button_generate_menu"
            Case BTN_HELP
                retval &= "button_help"
            Case BTN_HELP_MENU
                retval &= "button_help_menu"
            Case BTN_IMPORT
                retval &= "button_import"
            Case BTN_IMPORT_MENU
                retval &= "button_import_menu"
            Case BTN_LINK_TABLES
                retval &= "button_linktables"
            Case BTN_MENU_BUILDER
                retval &= "button_menu_builder"
            Case BTN_NEXT
                retval &= "button_next"
            Case BTN_NEW
                retval &= "button_new"
            Case BTN_OK
                retval &= "button_ok"
            Case BTN_OPEN
                retval &= "button_open"
            Case BTN_PAGE_BUILDER
                retval &= "button_page_builder"
            Case BTN_PROPERTIES
                retval &= "button_properties"
            Case BTN_REFRESH
                retval &= "button_refresh"
            Case BTN_RELINK_TABLES
                retval &= "button_relink"
            Case BTN_REMOVE
                retval &= "button_remove"
            Case BTN_RUN
                retval &= "button_run"
            ' Run and Run Properties share one image base name.
            Case BTN_RUN_PROPERTIES
                retval &= "button_run"
            Case BTN_QUERY
                retval &= "button_query"
            Case BTN_SCHEMA
                retval &= "button_schema"
            Case BTN_SEARCH_FOR_CHANGES
                retval &= "button_search"
            Case BTN_TABLES
                retval &= "button_tables"
            Case BTN_TOOLS_MENU
                retval &= "button_tools_menu"
            Case BTN_UNLINK_TABLES
                retval &= "button_unlink"

                'Menus
            Case MNU_DATABASE
                ' The menu images are numbered rather than named after their menus.
                retval &= "menu_dropdown1"
            Case MNU_FILE
                retval &= "menu_dropdown2"
            Case MNU_HELP
                retval &= "menu_dropdown3"
            Case MNU_GENERATE
                retval &= "menu_dropdown4"
            Case MNU_RUN
                retval &= "menu_dropdown5"
            Case MNU_TOOLS
                retval &= "menu_dropdown6"
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Image submit button whose picture comes from src or, when src is Nothing, from the caption
    ''' through GetImageFilenameWOExtension. Swap-image handlers for hover and focus are always
    ''' added to misc, and the pending access key is not consumed.
    ''' </summary>
    Friend Shared Function createImageButton(ByVal value As String, Optional ByVal name As String = SUBMIT_BUTTON_NAME, Optional ByVal src As String = Nothing, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""
        Dim buttonWidth = 75

        If value Is Nothing Then
            value = ""
        End If

        If src Is Nothing Then
            ' When src is derived, the name is replaced by the image base name, so any name passed
            ' in is ignored; "Add" yields NAME="button_add".
            src = GetImageFilenameWOExtension(value)
            name = src
        End If

        'we want to stick onmouseover, onmouseout, onfocus, onblur swap image calls
        misc &= " onmouseover=""swap_image('" & src & "');"""
        misc &= " onmouseout=""swap_image_restore('" & src & "');"""
        misc &= " onfocus=""swap_image('" & src & "');"""
        misc &= " onblur=""swap_image_restore('" & src & "');"""

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                End If

                ' For "Add" with no src the image source is /Designer/Images/button_add_off.gif
                ' and the class hover images use width 75.
                retval &= String.Format(IMAGE_BUTTON,
                                        "/Designer/Images/" & src & "_off.gif",
                                        HTMLAttributeEncode(value),
                                        HTMLAttributeEncode(name),
                                        misc,
                                        "button_medium",
                                        buttonWidth
                                        )
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Link wrapped around an image, with the image derived from name when src is Nothing. name,
    ''' href and target fill the template as given, and DISPLAY_ONLY shows the encoded name as text.
    ''' </summary>
    Friend Shared Function createImageLink(ByVal name As String, ByVal href As String, Optional ByVal target As String = "", Optional ByVal src As String = Nothing, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retval As String = ""

        If name Is Nothing Then
            name = ""
        End If

        If src Is Nothing Then
            src = GetImageFilenameWOExtension(name)
        End If
        ' Run Properties links get no swap-image handlers; every other link gets hover and focus
        ' handlers naming src.
        If name <> BTN_RUN_PROPERTIES Then
            misc &= " onmouseover=""swap_image('" & src & "');"""
            misc &= " onmouseout=""swap_image_restore('" & src & "');"""
            misc &= " onfocus=""swap_image('" & src & "');"""
            misc &= " onblur=""swap_image_restore('" & src & "');"""
        End If
        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((name))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_FIELD
                End If

                ' name becomes the anchor ID while the image NAME is src, so swap_image receives
                ' the same value that names the image.
                retval &= String.Format(IMAGE_LINK,
                                        name,
                                        href,
                                        target,
                                        misc,
                                        src,
                                        "/Designer/Images/" & src & "_off.gif"
                                        )
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Emits a script that focuses the named control, but only for the first control since
    ''' focusField was last emptied, or for the control whose name was preset in focusField.
    ''' Example: with focusField empty, text boxes "first" then "second" produce a script for
    ''' "first" and nothing for "second", because the first call stores its name.
    ''' </summary>
    Private Shared Function SetFocus(ByVal name As String, Optional ByVal index As Integer = -1, Optional ByVal isEntryField As Boolean = False) As String
        Dim retval As String = ""
        Dim separator As String

        ' An empty name, or NO_FOCUS in focusField, produces no script and leaves the stored focus
        ' state unchanged.
        If name = "" _
        OrElse focusField = NO_FOCUS Then
            Return retval
        End If

        'After the first time called, only the control specified by the
        'first call will actually be focussed on. This means that the first
        'call to this routine wins.
        If focusField = "" _
        Or name = focusField Then

            'Mark the fact that this field has been focussed
            focusField = name
            ' Stored so GetFocus can later rebuild the same focus statements without these
            ' arguments.
            focusIndex = index
            focusIsEntryField = isEntryField

            retval &= vbCrLf & "<SCRIPT LANGUAGE=""JavaScript"">" & vbCrLf
            retval &= "<!--" & vbCrLf

            separator = ""
            ' With an index the control is addressed as one element of the shared action-button
            ' collection, for example document.myForm["buttonAction"](2); otherwise by its own
            ' name.
            If index <> -1 Then
                separator = "[" & Chr(34) & SUBMIT_BUTTON_NAME & Chr(34) & "](" & index & ")"
            Else
                separator = "." & focusField
            End If
            retval &= "    window.focus();" & vbCrLf
            ' The script assumes the page form is named myForm.
            retval &= "    document.myForm" & separator & ".focus();" & vbCrLf
            If isEntryField Then
                'Entry fields get their contents selected (highlighted) when
                'they receive the focus; this is the default behavior for
                'text input boxes.
                retval &= "    document.myForm" & separator & ".select();" & vbCrLf
            End If
            retval &= "//-->" & vbCrLf
            retval &= "</SCRIPT>" & vbCrLf
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Rebuilds the focus and optional select statements from the state SetFocus stored, without
    ''' the SCRIPT wrapper or window.focus, so they can be placed inside another script; it returns
    ''' an empty string while focusField is empty.
    ''' </summary>
    Private Shared Function GetFocus() As String
        Dim retval As String = ""
        Dim separator As String = ""

        'If we need to set the focus don't insert a submit button handler because
        'pressing the button would initiate a form submit
        If focusField <> "" Then
            separator = ""
            If focusIndex <> -1 Then
                separator = "[" & Chr(34) & SUBMIT_BUTTON_NAME & Chr(34) & "](" & focusIndex & ")"
            Else
                separator = "." & focusField
            End If
            retval &= "    document.myForm" & separator & ".focus();" & vbCrLf
            If focusIsEntryField Then
                retval &= "    document.myForm" & separator & ".select();" & vbCrLf
            End If

        End If
        Return retval
    End Function

    'Used to wrap HTML into JavaScript - useful when want to hide wizard only controls on web page generated
    'from JSP
    Friend Shared Function WrapHTMLWithJavaScript(ByVal html As String) As String
        ' Turns markup into a script that writes it with document.write. Example: <b class="x"> is
        ' emitted inside the script as <b class=\"x\">.
        Dim retval As String = ""

        html = html.Replace("""", "\""")
        ' Line breaks become \r and \n escapes so the markup fits in one string literal, and "</"
        ' becomes "<\/" so a closing tag such as </SCRIPT> inside the markup cannot end the
        ' surrounding script block early.
        html = html.Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("</", "<\/")

        retval &= "<SCRIPT LANGUAGE=""JavaScript"">" & vbCrLf
        retval &= "<!--" & vbCrLf
        retval &= "    document.write( """ & html & """ );" & vbCrLf
        retval &= "//-->" & vbCrLf
        retval &= "</SCRIPT>" & vbCrLf

        Return retval

    End Function

    'returns something like this:
    ' onchange='myForm.scrollTo.value="FiltersMarkup1PlaceHolder";this.form.submit();'
    ' controlEvent is something like "onchange" or "onclick"
    ' controlId is something like "FiltersMarkup1"
    Friend Shared Function getFormSubmitDirective(ByVal controlEvent As String, ByVal controlId As String) As String
        ' The anchor id matches the placeholder anchors that createDropDown and createCheckBox
        ' emit for the same name. The handler stores that id in a scrollTo field of the form named
        ' myForm before submitting, and the attribute is wrapped in single quotes so the id can
        ' sit in double quotes.
        Dim anchorId As String = controlId & "PlaceHolder"
        Return controlEvent & "='myForm.scrollTo.value=""" & anchorId & """;this.form.submit();'"
    End Function

    'Creates a text box without a maximum length.
    'Note that in the DISPLAY_ONLY state the value is displayed as text
    Friend Shared Function createTextBox(ByVal value As String, ByVal name As String, ByVal visibleSize As Integer, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        ' DISPLAY_ONLY shows the encoded value; DISABLED adds the greyed style. An enabled box
        ' asks for focus as an entry field, so its text is selected when it gets focus.
        Dim retval As String = ""
        If value Is Nothing Then
            value = ""
        End If
        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If
        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_FIELD
                End If

                retval &= String.Format(ORIGINAL_TEXTBOX,
                                        HTMLAttributeEncode(name),
                                        HTMLAttributeEncode(value),
                                        visibleSize,
                                        misc
                                        )
        End Select
        If state = controlState.ENABLED Then
            retval &= SetFocus(name, -1, True)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Boolean check box that always posts True or False through a hidden field of the given name.
    ''' A null value is treated as False, and any value other than exactly "True" renders unchecked
    ''' with a hidden value of False.
    ''' </summary>
    Friend Shared Function createRealCheckBox(ByVal value As String, ByVal name As String, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retVal As String = ""

        If IsNothing(value) Then
            value = NO
        End If

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If
        Select Case state
            Case controlState.HIDDEN
                Exit Select
            Case controlState.DISPLAY_ONLY, controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISPLAY_ONLY Or state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                End If

                ' The value is compared with YES twice: once for the CHECKED attribute and once
                ' for the hidden field's starting value, keeping the visible box and the posted
                ' value in step.
                retVal &= String.Format(REALCHECKBOX,
                                        HTMLAttributeEncode(name),
                                        CType(IIf((value = YES), "CHECKED", ""), String),
                                        CType(IIf((value = YES), YES, NO), String),
                                        "{",
                                        "}",
                                        misc
                                        )
        End Select
        ' Focus is requested by name, so the script addresses the hidden field named name, since
        ' the visible box has no NAME.
        If state = controlState.ENABLED Then
            retVal &= SetFocus(name)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Despite its name this renders a Yes/No radio pair sharing one name, preceded by a
    ''' placeholder anchor for getFormSubmitDirective. It never requests focus.
    ''' </summary>
    Friend Shared Function createCheckBox(ByVal value As String, ByVal name As String, Optional ByVal misc As String = "", Optional ByVal state As controlState = controlState.ENABLED) As String
        Dim retVal As String = ""

        If value Is Nothing Then
            value = ""
        End If

        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If

        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY, controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISPLAY_ONLY Or state = controlState.DISABLED Then
                    misc &= DISABLED_CTRL
                End If

                'NOTE: rendered as a pair of radio buttons, "Yes" and "No".
                retVal &= "<a id=""" & name & "PlaceHolder"" style=""position:relative"" />"
                retVal &= String.Format(RADIOBUTTON,
                                        HTMLAttributeEncode(name),
                                        YES,
                                        CType(IIf((value = YES), "CHECKED", ""), String),
                                        misc
                                        )
                retVal &= "Yes"
                ' No is checked for every value other than exactly "True", including an empty or
                ' null value, so exactly one of the pair starts checked.
                retVal &= String.Format(RADIOBUTTON,
                                        HTMLAttributeEncode(name),
                                        NO,
                                        CType(IIf((value <> YES), "CHECKED", ""), String),
                                        misc
                                        )
                retVal &= "No"
        End Select

        Return retVal
    End Function

#End Region

#Region "Private Properties & Subroutines"
    ''' <summary>
    ''' Shared body of the three sized text boxes: HTMLMask must have the name, value, size, max
    ''' length and extra-attribute slots in that order. It maps null to empty, consumes the pending
    ''' access key, and lets an enabled box request focus with text selection.
    ''' </summary>
    Private Shared Function _createTB(
                 HTMLMask As String,
                 ByVal value As String,
                 ByVal name As String,
                 ByVal visibleSize As Integer,
                 ByVal maximumSize As Integer,
                 Optional misc As String = "",
                 Optional state As controlState = controlState.ENABLED) As String

        Dim retval As String = ""

        If value Is Nothing Then
            value = ""
        End If
        If lastAccessKey <> "" Then
            misc &= "accesskey=""" & lastAccessKey & """"
            lastAccessKey = ""
        End If
        Select Case state
            Case controlState.HIDDEN
            Case controlState.DISPLAY_ONLY
                retval &= HTMLEncode((value))
            Case controlState.DISABLED, controlState.ENABLED
                If state = controlState.DISABLED Then
                    misc &= DISABLED_FIELD
                End If

                retval &= String.Format(HTMLMask,
                                        HTMLAttributeEncode(name),
                                        HTMLAttributeEncode(value),
                                        visibleSize,
                                        maximumSize,
                                        misc
                                        )
        End Select
        ' Focus is requested as an entry field, so the script both focuses the box and selects its
        ' text.
        If state = controlState.ENABLED Then
            retval &= SetFocus(name, -1, True)
        End If
        Return retval
    End Function
#End Region

End Class
End Namespace
