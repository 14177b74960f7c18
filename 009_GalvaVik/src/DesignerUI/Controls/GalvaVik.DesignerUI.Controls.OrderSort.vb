' Shows one designer component group in a property grid as a drop-down control, and adds a
' Pagination control that only passes its group on to its base class. OrderSort keeps the group it
' was built with and reads and writes that group's named passthrough attributes for the values the
' grid shows. Before a new priority number is written, it is checked against every other OrderSort
' group on the same table in the block editor's component definition. Through this property, two
' sorts on one table therefore cannot end up with the same priority.
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    ''' <summary>
    ''' Each instance wraps one ComponentAttributeGroup, and the grid-facing properties below read
    ''' it each time they run rather than caching its values.
    ''' </summary>
    <Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class OrderSort
        Inherits System.Web.UI.WebControls.DropDownList

        Dim comp As ComponentAttributeGroup
        ''' <summary>
        ''' Field initializers run during construction, so the main form's current design page and
        ''' its block editor must already exist when an OrderSort is created; the definition is
        ''' captured once and is not refreshed if the current page changes later.
        ''' </summary>
        Dim compDef As ComponentDefinition = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
        Private _MaxGeneratedItems As String = "Default"
        Shared PriorityCounter As Integer = 0

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '/*****************************************************************************
        'IsAttributePresent
        'Description: used to check whether the attribute is present or not
        '*****************************************************************************/
        Public Function IsAttributePresent(ByVal name As String) As Boolean
            Return Me.comp.PassthroughList.Contains(name)
        End Function

        '/*****************************************************************************
        'CreateOrUpdateAttribute
        'Description: used to update the attribute if present
        '*****************************************************************************/
        Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As String) As Boolean
            ' Only an attribute that already exists is rewritten, and it keeps its existing
            ' passthrough type; an unknown name changes nothing, yet True comes back either way,
            ' so the result does not tell the caller whether anything was written.
            If Me.IsAttributePresent(name) Then
                Me.comp.CreateOrUpdatePassthroughAttribute(name, value, DirectCast(Me.comp.PassthroughList(name), PassthroughValue).Type)
            End If
            Return True
        End Function

        <System.ComponentModel.DisplayName(PropertyGridConstant.ControlTypeDisplay), _
        System.ComponentModel.DefaultValue("OrderSort"), _
        System.ComponentModel.Description(PropertyGridConstant.ControlTypeDesc), _
        System.ComponentModel.Category(PropertyGridConstant.AttributeCategory)> Public Property ControlType() As Object
            Get
                ' The getter always reports "OrderSort" and the setter discards any edit, so this
                ' grid entry cannot change the control type.
                Return "OrderSort"
            End Get
            Set(ByVal Value As Object)
                Return
            End Set
        End Property

        <System.ComponentModel.Category(PropertyGridConstant.AttributeCategory), _
        System.ComponentModel.Description(PropertyGridConstant.SecurityDesc), _
        System.ComponentModel.DisplayName(PropertyGridConstant.SecurityDisplay), _
        System.ComponentModel.Editor(GetType(GalvaVik.DesignerUI.Controls.PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property Security() As Object
            Get
                ' The grid shows whatever text PropertyGridUtils builds from the group; edits are
                ' handled by the editor named in the attribute above.
                Return GalvaVik.DesignerUI.Controls.PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)
                'We've delegated the functionality of this property to the PropertyUITypeEditor
                Return
            End Set
        End Property

        <System.ComponentModel.DisplayName(PropertyGridConstant.PriorityNo), _
       System.ComponentModel.Category(PropertyGridConstant.AttributeCategory), _
       System.ComponentModel.DefaultValue("1"), _
       System.ComponentModel.Description(PropertyGridConstant.PriorityNoDesc)> Public Property PriorityNumber() As Integer
            Get
                ' Scans every passthrough entry for the key PriorityNo and converts its value with
                ' CInt, so a stored "3" yields 3; with no such entry the result is 0.
                Dim de As DictionaryEntry
                Dim priority As Integer = 0
                For Each de In Me.comp.PassthroughList
                    If de.Key = "PriorityNo" Then
                        priority = CInt(DirectCast(de.Value, PassthroughValue).Value)
                    End If
                Next
                Return priority
            End Get
            Set(ByVal value As Integer)
                ' Gathers the priorities already taken by OrderSort groups that share this group's
                ' table name, which can include this group's own current value.
                Dim checkallorder As New System.Collections.ArrayList

                Dim de, de1, dealDe As DictionaryEntry

                For Each de In Me.compDef.subComponentAttributeGroups
                    If CType(de.Value, ComponentAttributeGroup).Type.Equals("OrderSort") Then
                        For Each de1 In CType(de.Value, ComponentAttributeGroup).PassthroughList
                            If de1.Key.ToString() = "PriorityNo" AndAlso comp.TableName = CType(de.Value, ComponentAttributeGroup).TableName Then
                                checkallorder.Add(Convert.ToInt32(DirectCast(de1.Value, PassthroughValue).Value))
                            End If
                        Next
                    End If
                Next

                ' The new value is written only onto an existing PriorityNo entry and keeps that
                ' entry's type, so a group without one is left unchanged.
                For Each dealDe In comp.PassthroughList
                    If dealDe.Key = "PriorityNo" Then
                        ' Example: if the sorts on the same table hold 1 and 2, setting 2 is
                        ' ignored, setting 3 stores "3", and setting the current value again
                        ' changes nothing.
                        If checkallorder.Contains(value) Then
                            Continue For
                        End If
                        ' Zero and negative numbers are dropped without notice, so the grid keeps
                        ' showing the old priority.
                        If value > 0 Then
                            'set the PriorityNo into the comp.
                            comp.CreateOrUpdatePassthroughAttribute("PriorityNo", CStr(value), DirectCast(dealDe.Value, PassthroughValue).Type)
                        End If
                    End If
                Next
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pagination adds nothing of its own: it hands its group straight to the UserControl base
    ''' constructor.
    ''' </summary>
    <Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Pagination
        Inherits UserControl

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            MyBase.New(comp)
        End Sub
    End Class
End Namespace
