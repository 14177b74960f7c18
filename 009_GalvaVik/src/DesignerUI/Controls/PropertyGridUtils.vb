' Connects a component's attribute group in the designer to the object that a property grid edits
' for it. CreateObject picks a control class from the group's Type, display style, rendered markup
' or tag name, builds it by class name from this assembly, and then copies the group's passthrough
' attributes into it through SetProperty. UpdatePassthroughAttributes goes the other way and
' writes an edited grid value back into the group. Nested grid rows are named by joining property
' names with "-", and SetProperty and HasProperty split such a name to walk into child objects.
' Expression values appear on the grid wrapped in braces and are stored in the group without them.
Imports System.IO
Imports System.Web.UI
Imports BaseClasses.Web
Imports BaseClasses.Utils
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.SchemaManagement
Imports System.Reflection

Namespace DesignerUI.Controls
Public Module PropertyGridUtils

    ''' <summary>
    ''' Fills a ComboBox that is never shown, using the same format list as the field properties
    ''' dialog for the linked column's type, and lets InitializeDisplayFormat select the component's
    ''' current format; the result is the combo's text, or "" when no column is linked or the combo
    ''' ends up disabled.
    ''' </summary>
    Function GetDisplayFormatString(ByVal comp As ComponentAttributeGroup) As String
        Dim displayStyle As String = comp.TableName
        Dim currentCol As ColumnDefinition = Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(comp.TableName, comp.FieldName)
        Dim cb As New ComboBox
        If Not currentCol Is Nothing Then

            DesignerUI.Dialogs.FieldPropertiesDialog.PopulateFormat(cb, currentCol.Type, currentCol, False, True)
            If cb.Enabled Then
                ' Reads the component definition from the block editor of the design page
                ' currently open on the main form, so this relies on such a page being open.
                FieldValueStyleBinder.InitializeDisplayFormat(cb, currentCol, Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, comp, comp.Name)
            End If
        Else
            cb.Enabled = False
        End If
        If cb.Enabled Then
            Return cb.Text
        End If
        Return ""
    End Function

    ''' <summary>
    ''' An empty RequiredRoles value means no restriction and shows as "Everyone"; any exception
    ''' from role matching gives "".
    ''' </summary>
    Function GetSecurityText(ByVal comp As ComponentAttributeGroup) As String
        Dim roles As String = comp.GetPropertyString("RequiredRoles", True, "")
        Try
            If roles = "" Then
                Return "Everyone"
            End If
            Dim rolesTxt As String = CodeGenerator.XSLTCodeGenFunctions.GetMatchingRoles(roles)
            ' NOT_ANONYMOUS is replaced before ANONYMOUS because ANONYMOUS is a substring of it;
            ' in the other order "NOT_ANONYMOUS" would become "NOT_Not signed-in users".
            rolesTxt = rolesTxt.Replace("NO_ACCESS", "No one")
            rolesTxt = rolesTxt.Replace("NOT_ANONYMOUS", "Signed-in users")
            rolesTxt = rolesTxt.Replace("ANONYMOUS", "Not signed-in users")

            Return rolesTxt
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reads LoginRequired from the definition itself and returns the matched roles without the
    ''' readable replacements above; the result is "" when the attribute is empty or matching
    ''' throws.
    ''' </summary>
    Function GetSecurityText(ByVal comDef As ComponentDefinition) As String
        Dim roles As String = comDef.GetSelfAttribute("LoginRequired", "")
        Try
            If roles <> "" Then
                Return CodeGenerator.XSLTCodeGenFunctions.GetMatchingRoles(roles)
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Builds "&lt;arg&gt;=PK" from the data source argument, so "ID" gives "ID=PK"; with no
    ''' argument it returns Nothing, not "".
    ''' </summary>
    Function GetQueryString(ByVal comp As ComponentAttributeGroup) As String
        Dim QS As String = Nothing
        Dim FormatString As String = comp.GetPropertyString("InternalUse:DataSourceArg", True, "")
        If FormatString <> "" Then
            QS = FormatString + "=PK"
        End If
        Return QS
    End Function

    ''' <summary>
    ''' Renders the control's markup and names the rich-text editor from the tag prefix found in it.
    ''' The result is Nothing when the name or definition is missing, when no parser tag exists,
    ''' when no prefix matches, or when rendering throws.
    ''' </summary>
    Function IsFCKEditor(ByVal ctrlName As String, ByVal compDef As ComponentDefinition) As String
        If (ctrlName = "" OrElse compDef Is Nothing) Then
            Return Nothing
        End If
        Dim tg As Parser.Tag = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParserTag(ctrlName)
        If tg Is Nothing Then
            Return Nothing
        End If
        Try
            Dim ImlCmp As ImlBaseComponent = ImlComponentFactory.GetImlNonPanelComponent(tg, compDef)
            Dim mysw As StringWriter = New StringWriter
            Dim atw As New AspxTextWriter(mysw)
            Dim str As String = ImlCmp.RenderTags(atw)
            atw.Flush()
            atw.Close()
            If str.Contains("custom:CustomEditor") OrElse str.Contains("custom:HTMLEditor") Then
                Return "HTML Editor"
            ElseIf str.Contains("FCKeditorV2:FCKeditor") Then
                Return "FCKEditor"
            ElseIf str.Contains("CE:Editor") Then
                Return "Cute Editor"
            ElseIf str.Contains("CKEditor:CKEditorControl") Then
                Return "CKEditor"
            End If
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function

    'this method is to walk up the tree to get the passthrough attribute name         
    Function GetPassthroughAttributeName(ByVal gridItem As System.Windows.Forms.GridItem) As String
        'This means that passthrough attribute are not supported for 
        'properties with expandable types, since the concat with property
        'name will create a string with some namespace characters (like '.').
        If (gridItem Is Nothing) Then

            Return ""
        End If

        If (gridItem.GridItemType = System.Windows.Forms.GridItemType.Category) Then

            Return ""
        End If

        ' A property whose parent is missing or is not a property row (for example a category
        ' header) ends the walk and contributes only its own name.
        If (gridItem.Parent Is Nothing OrElse gridItem.Parent.GridItemType <> System.Windows.Forms.GridItemType.Property) Then

            Return gridItem.PropertyDescriptor.Name
        End If

        ' A nested row is joined to its parent chain with "-", so Bold under Font gives
        ' "Font-Bold"; Trim drops any dash left at either end.
        Return (GetPassthroughAttributeName(gridItem.Parent) + ("-" + gridItem.PropertyDescriptor.Name)).Trim(CType("-", Char))
    End Function

    ''' <summary>
    ''' A missing object or property gives False.
    ''' </summary>
    Function IsPropertyBrowsable(ByVal obj As Object, ByVal propertyName As String) As Boolean
        If (obj Is Nothing OrElse Not HasProperty(obj, propertyName)) Then
            Return False
        End If

        Dim propInfo As System.Reflection.PropertyInfo = GetPropertyInfo(obj, propertyName)
        Try
            ' Takes the first BrowsableAttribute, including inherited ones. When the property has
            ' none, indexing (0) throws and the catch returns True, which matches the grid's
            ' default of showing a property. A dashed nested name passes HasProperty but is not
            ' found by GetPropertyInfo, so it also ends in the catch and gives True.
            Return CType(propInfo.GetCustomAttributes(GetType(System.ComponentModel.BrowsableAttribute), True)(0),
                    System.ComponentModel.BrowsableAttribute).Browsable
        Catch _ex1 As System.Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' The name is split at its first "-", so "Font-Bold-Size" becomes "Font" and "Bold-Size". The
    ''' call then recurses into the child object, which supports any depth. Lookup is
    ''' case-insensitive over public instance properties, and any exception gives False.
    ''' </summary>
    Function SetProperty(ByVal obj As Object,
                           ByVal propertyName As String, ByVal val As Object) As Boolean
        Try
            Dim propInfo As System.Reflection.PropertyInfo
            Dim nestChildName As String = ""
            If propertyName.Contains("-") Then
                nestChildName = propertyName.Substring(propertyName.IndexOf("-") + 1,
                                                       propertyName.Length - propertyName.IndexOf("-") - 1)
                propertyName = propertyName.Substring(0, propertyName.IndexOf("-"))
            End If
            propInfo = obj.GetType().GetProperty(propertyName, Reflection.BindingFlags.GetProperty Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            If propInfo Is Nothing Then
                Return False
            End If
            If nestChildName <> "" Then
                Dim ChildObj As Object = GetPropertyValue(obj, propertyName)
                ' A nested value can't be set while its parent property is Nothing.
                If ChildObj Is Nothing Then Return False
                Return SetProperty(ChildObj, nestChildName, val)
            End If


            ' Color values come from HTML text such as "#FF0000" or "Red". If that conversion
            ' fails, val stays a string, SetValue throws, and the outer catch returns False.
            If propInfo.PropertyType Is GetType(System.Drawing.Color) Then
                Try
                    val = System.Drawing.ColorTranslator.FromHtml(val.ToString)
                Catch ex As System.Exception

                End Try
            Else
                Try
                    Dim mi As System.Reflection.MethodInfo

                    ' Most of the core classes we'd like to handle
                    ' will have Parse/TryParse methods for our use.
                    ' Using this convention could address many scenarios.

                    mi = propInfo.PropertyType.GetMethod(
                             "Parse", New System.Type() {GetType(String)})
                    ' A static Parse(String) on the target type converts text such as "42" into an
                    ' Integer or "True" into a Boolean. String has no such method, so string
                    ' values pass through unchanged.
                    If mi IsNot Nothing Then
                        val = mi.Invoke(Nothing, New Object() _
                                        {val.ToString()})
                    ElseIf propInfo.PropertyType.BaseType IsNot Nothing Then
                        ' Without Parse(String), the base type is searched for Parse(Type, String,
                        ' Boolean). For an enum property that is System.Enum.Parse, called with
                        ' ignoreCase True, so "left" matches a member named Left.
                        mi = propInfo.PropertyType.BaseType.GetMethod(
                                 "Parse", New System.Type() {GetType(System.Type),
                                                             GetType(String), GetType(Boolean)})
                        If mi IsNot Nothing Then
                            val = mi.Invoke(Nothing, New Object() _
                                            {propInfo.PropertyType, val.ToString(), True})
                        End If
                    End If
                Catch ex As System.Exception

                End Try

            End If

            ' val is the converted value if parsing worked and the original value otherwise. A
            ' type mismatch raises here and turns into False. A Nothing val makes ToString throw
            ' in the parsing step and reaches this line unchanged.
            propInfo.SetValue(obj, val, Nothing)
            ' Return that we succeeded
            Return True

        Catch _ex1 As System.Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Follows the same dashed-name walk as SetProperty but only checks that each level exists. An
    ''' intermediate value of Nothing counts as missing.
    ''' </summary>
    Function HasProperty(ByVal obj As Object,
                          ByVal propertyName As String) As Boolean
        Try
            Dim propInfo As System.Reflection.PropertyInfo
            Dim nestChildName As String = ""
            If propertyName.Contains("-") Then
                nestChildName = propertyName.Substring(propertyName.IndexOf("-") + 1,
                                                       propertyName.Length - propertyName.IndexOf("-") - 1)
                propertyName = propertyName.Substring(0, propertyName.IndexOf("-"))
            End If
            propInfo = obj.GetType().GetProperty(propertyName, Reflection.BindingFlags.GetProperty Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            If propInfo Is Nothing Then
                Return False
            End If
            If nestChildName <> "" Then
                Dim ChildObj As Object = GetPropertyValue(obj, propertyName)
                If ChildObj Is Nothing Then Return False
                Return HasProperty(ChildObj, nestChildName)
            End If
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up a single level only, with no dash splitting. It returns Nothing for a missing
    ''' property, for a property holding Nothing, and for lookups that throw, such as two properties
    ''' whose names differ only in case.
    ''' </summary>
    Function GetPropertyValue(ByVal obj As Object,
                               ByVal propertyName As String) As Object

        Try
            Dim propInfo As System.Reflection.PropertyInfo =
                    obj.GetType().GetProperty(
                        propertyName, Reflection.BindingFlags.GetProperty Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            If propInfo Is Nothing Then
                Return Nothing
            End If
            Return propInfo.GetValue(obj, Nothing)
        Catch _ex1 As System.Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same case-insensitive lookup as GetPropertyValue but returns the metadata; it gives
    ''' Nothing when the property is missing or the lookup throws.
    ''' </summary>
    Function GetPropertyInfo(ByVal obj As Object,
                          ByVal propertyName As String) As System.Reflection.PropertyInfo
        Try
            Dim propInfo As System.Reflection.PropertyInfo =
                    obj.GetType().GetProperty(
                        propertyName, Reflection.BindingFlags.GetProperty Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            Return propInfo
        Catch _ex1 As System.Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Converts the value with Convert.ToString, and a missing or Nothing value gives "".
    ''' </summary>
    Function GetPropertyInString(ByVal obj As Object, ByVal propertyName As String) As String
        Dim val As Object = GetPropertyValue(obj, propertyName)
        If Not val Is Nothing Then
            Return Convert.ToString(val)
        End If
        Return ""
    End Function


    ''' <summary>
    ''' A named color keeps its name, such as "Red". Any other color's Name is its ARGB hex, such as
    ''' "ff336699", which gets a "#" prefix to become "#ff336699".
    ''' </summary>
    Function GetColorInString(ByVal colorObj As System.Drawing.Color) As String
        Dim result As String = colorObj.Name
        If Not colorObj.IsNamedColor Then
            result = "#" + result
        End If
        Return result
    End Function

    Function CreateObject(ByVal tag As Parser.Tag, ByVal compDef As ComponentDefinition) As Object
        Dim namespaceName As String = "GalvaVik.DesignerUI.Controls"
        Dim baseClassName As String = ""
        ' Without a compositor for the tag's identifier there is no attribute group to build from,
        ' so the result is Nothing.
        If Not compDef.IsCompositorExisting(tag.Identifier) Then
            Return Nothing
        End If
        Dim ComponentAttributeGroup As ComponentAttributeGroup = compDef.GetCompositor(tag.Identifier, False)
        Dim retObj As Object = Nothing

        ' For text-box field values, the rendered markup decides which editor wrapper to build. If
        ' no known prefix appears, retObj stays Nothing and the name-based fallback below is used.
        If StringUtils.InvariantEquals(ComponentAttributeGroup.GetAttribute("Type", ""), "FieldValue", True) AndAlso StringUtils.InvariantEquals(ComponentAttributeGroup.GetAttribute("FieldDisplayStyle", ""), "TextBox", True) Then
            Dim ImlCmp As ImlBaseComponent = ImlComponentFactory.GetImlNonPanelComponent(tag, compDef)
            Dim mysw As StringWriter = New StringWriter
            Dim atw As New AspxTextWriter(mysw)
            Dim str As String = ImlCmp.RenderTags(atw)
            atw.Flush()
            atw.Close()
            If str.Contains("FCKeditorV2:FCKeditor") Then
                retObj = New FCKEditor(ComponentAttributeGroup)
            ElseIf str.Contains("custom:CustomEditor") OrElse str.Contains("custom:HTMLEditor") Then
                retObj = New HTMLEditor(ComponentAttributeGroup)
            ElseIf str.Contains("CE:Editor") Then
                retObj = New CuteEditor(ComponentAttributeGroup)
            ElseIf str.Contains("CKEditor:CKEditorControl") Then
                retObj = New CKEditor(ComponentAttributeGroup)
            End If
        ElseIf StringUtils.InvariantEquals(ComponentAttributeGroup.GetAttribute("Type", ""), "Record", True) AndAlso Designer.PanelTemplateManager.IsWorkFlowPanel(ComponentAttributeGroup.GetPropertyString("PanelType", True, "")) Then
            retObj = New Workflow(ComponentAttributeGroup)
        ElseIf StringUtils.InvariantEquals(ComponentAttributeGroup.GetAttribute("Type", ""), "Selection", True) Then
            If StringUtils.InvariantEquals(ComponentAttributeGroup.GetAttribute("InsideItemTemplate", ""), "True", True) Then
                retObj = New RowSelection(ComponentAttributeGroup)
            ElseIf ComponentAttributeGroup.IsAttributePresent("FieldValueStyle") Then
                If (ComponentAttributeGroup.GetAttribute("FieldValueStyle", Nothing) = "CheckBox") Then
                    retObj = New Selection_CheckBox(ComponentAttributeGroup)
                ElseIf (ComponentAttributeGroup.GetAttribute("FieldValueStyle", Nothing) = "DropDownList") Then
                    retObj = New Selection_DropDownList(ComponentAttributeGroup)
                End If
            Else
                retObj = New ToggleAll(ComponentAttributeGroup)
            End If
        ElseIf StringUtils.InvariantEquals(tag.Name, "gen:datepagination", True) Then
            retObj = CommonUtils.CreateObject(System.Reflection.Assembly.GetExecutingAssembly(),
                                  namespaceName, "DatePagination", New Object() {ComponentAttributeGroup, compDef})
        ElseIf StringUtils.InvariantEquals(tag.Name, "gen:fieldlabel", True) Then
            Dim classtype As String = ComponentAttributeGroup.GetAttribute("Type", Nothing)
            retObj = CommonUtils.CreateObject(System.Reflection.Assembly.GetExecutingAssembly(),
                                  namespaceName, "FieldLabel_" + classtype, New Object() {ComponentAttributeGroup})
        ElseIf StringUtils.InvariantEquals(tag.Name, "asp:chart", True) Then
            retObj = CommonUtils.CreateObject(System.Reflection.Assembly.GetExecutingAssembly(),
                                        namespaceName, "Chart_" + ComponentAttributeGroup.GetPropertyString("ChartType", True, ""), New Object() {ComponentAttributeGroup, compDef})
        End If

        ' The fallback builds a class name from attributes. It starts from Type, except for the
        ' two gallery panel styles, which use "Gallery".
        If retObj Is Nothing Then
            If ComponentAttributeGroup.IsAttributePresent("Type") Then
                If (ComponentAttributeGroup.IsAttributePresent("PanelStyle")) Then
                    If ((ComponentAttributeGroup.GetAttribute("PanelStyle", Nothing).Equals("ShowGallery") OrElse ComponentAttributeGroup.GetAttribute("PanelStyle", Nothing).Equals("ShowGallerywithOverlaidText"))) Then
                        baseClassName = "Gallery"
                    Else
                        baseClassName = ComponentAttributeGroup.GetAttribute("Type", Nothing)
                    End If
                Else
                    baseClassName = ComponentAttributeGroup.GetAttribute("Type", Nothing)
                End If
            End If

            ' For Aspx groups the last segment of ControlClass is appended, so Type "Foo" with
            ' ControlClass "A.B.Baz" gives "Foo_Baz"; a ControlClass without a dot adds nothing.
            ' Other groups get their FieldDisplayStyle appended instead, for example
            ' "FieldValue_TextBox".
            If (ComponentAttributeGroup.Type = "Aspx" AndAlso ComponentAttributeGroup.IsAttributePresent("Type")) Then
                Dim controlClass As String = ComponentAttributeGroup.GetAttribute("ControlClass", Nothing)
                If (controlClass.Contains(".")) Then
                    baseClassName = baseClassName + "_" + controlClass.Substring(controlClass.LastIndexOf(".") + 1, controlClass.Length - controlClass.LastIndexOf(".") - 1)
                End If
            ElseIf ComponentAttributeGroup.IsAttributePresent("FieldDisplayStyle") Then
                baseClassName = baseClassName + "_" + ComponentAttributeGroup.GetAttribute("FieldDisplayStyle", Nothing)
            End If

            retObj = CommonUtils.CreateObject(System.Reflection.Assembly.GetExecutingAssembly(),
                                  namespaceName, baseClassName, New Object() {ComponentAttributeGroup})
        End If
        If retObj IsNot Nothing Then
            ' The SortedList orders keys, so "Font" is applied before "Font-Bold" and the parent
            ' property is set before its nested values are reached.
            Dim passthroughMap As System.Collections.SortedList = New SortedList(ComponentAttributeGroup.PassthroughList)
            Dim passthroughAttrEnum As System.Collections.IDictionaryEnumerator = passthroughMap.GetEnumerator()

            While passthroughAttrEnum.MoveNext()
                Dim passthroughAttrWrapper As PassthroughValue = CType(passthroughAttrEnum.Value, PassthroughValue)
                ' Expression values are wrapped in braces, which is the form
                ' UpdatePassthroughAttributes unwraps when the grid writes them back.
                ' SetProperty's result is ignored, so an attribute that doesn't fit a property is
                ' skipped silently.
                If (System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.Expression) = passthroughAttrWrapper.Type) Then
                    SetProperty(retObj, passthroughAttrEnum.Key.ToString(), ("{" + (passthroughAttrWrapper.Value + "}")))
                Else
                    SetProperty(retObj, passthroughAttrEnum.Key.ToString(), passthroughAttrWrapper.Value)
                End If
            End While
        End If

        Return retObj
    End Function

    Sub UpdatePassthroughAttributes(ByVal comp As ComponentAttributeGroup, ByVal name As String, ByVal val As String)
        Dim [type] As String
        ' In VB, Nothing compares equal to "", so a value of Nothing or "" always removes the
        ' property, whether or not it exists.
        If (comp.IsPropertyExists(name, True) AndAlso (val Is Nothing)) OrElse (val = "") Then
            comp.RemoveProperty(name, True)
        Else
            ' A braced value is stored as an Expression without its braces, so "{Now()}" is saved
            ' as "Now()".
            If (val.StartsWith("{") AndAlso val.EndsWith("}")) Then
                comp.AddOrModifyProperty(name, val.Substring(1, val.Length - 2), Cdf.Generated.PassThroughValueType.Expression, True)
            Else
                ' A new property defaults to LiteralString, and an existing one keeps its stored
                ' type unless the check below changes it.
                [type] = System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.LiteralString)
                If (comp.IsPropertyExists(name, True)) Then
                    [type] = comp.GetProperty(name, True).Type
                End If
                'this because true/false is actually literal string,
                'but it will look like expression at design time since it has expression build control
                'to solve this, we intentially put this check, it will change the type if user put anything 
                'else other than expression to literal string.
                If ([type] = System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.Expression)) Then
                    comp.AddOrModifyProperty(name, val, System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.LiteralString), True)
                Else
                    comp.AddOrModifyProperty(name, val, [type], True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The dictionary behind one expandable group row of the property grid: each descriptor of
    ''' the group under its own name, in order, so that a nested DictionaryPropertyGridAdapter
    ''' lists them as they are. groupName is the row the group is shown under.
    ''' </summary>
    Function CreateExpandableObject(ByVal descriptors As ArrayList, ByVal groupName As String) As IDictionary
        ' OrderedDictionary keeps the descriptors in insertion order. A repeated name replaces the
        ' earlier descriptor but keeps its original position.
        Dim expandable As New Specialized.OrderedDictionary()
        For Each descriptor As PropertyDescriptor In descriptors
            expandable(descriptor.Name) = descriptor
        Next
        Return expandable
    End Function

End Module

''' <summary>
''' Marker attribute with no members, so its only effect comes from code that checks whether a
''' member carries it.
''' </summary>
Public Class SpecialNamingAttribute
    Inherits Attribute
End Class

Public Class ShowRereshDataSource
    Inherits Attribute
End Class

Public Class ShowRereshFormula
    Inherits Attribute
End Class

End Namespace
