' Lets the designer bind a FieldStatistic tag to a table, a field and a page scope. The
' constructor fills the table combo box from one of three sources. It uses the tag's stored Table
' and Field passthroughs if present, otherwise the parent compositor's Table attribute, otherwise
' it fills it unfiltered. It then adds the two scope items and selects one of them. Changing the
' table refills the field list, and SaveBindings writes the three selections back before handing
' off to the base class.
Imports System.ComponentModel

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Imports BaseClasses.Utils

Namespace DesignerUI

Friend Class FieldStatisticBinder
    Inherits TagBinderBase

    ''' <summary>
    ''' These are shared item instances so the selection code can set SelectedItem by reference;
    ''' their values AllPages and CurrentPage are what SaveBindings stores.
    ''' </summary>
    Private _listItemAllPages As New Web.UI.WebControls.ListItem("All Pages", "AllPages")
    Private _listItemCurrentPage As New Web.UI.WebControls.ListItem("Current Page", "CurrentPage")

    '-----------------------------------------------------------------------
    '(1) GENERAL STUFF: CONSTRUCTORS

    Friend Sub New()
        ' This call is required by Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub


    ''' <summary>
    ''' Passes the tag name FieldStatistic to the base; InitializeBindableComponents must run after
    ''' InitializeComponent because it fills the designer's combo boxes.
    ''' </summary>
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
        MyBase.New(node, cbf, "FieldStatistic")

        ' This call is required by Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        InitializeBindableComponents()
    End Sub

    Private Sub InitializeBindableComponents()
        Dim selectedTableOrView As String
        Dim selectedField As String
        Dim fieldStatisticScopeAttr As String

        ' A stored Table passthrough wins over the parent compositor's attribute; here the
        ' selected table value goes in the second argument of PopulateFieldList with an empty
        ' first argument, and the stored Field text is then matched exactly, where a miss gives
        ' index -1 and clears the selection.
        If Me.GetPassthrough("Table") <> "" Then
            PopulateTableList(Me.GetPassthrough("Table"), cmbTableViewQuery, True, True, True)
            selectedTableOrView = ""
            selectedField = BinderUtils.GetSelectedItemValue(cmbTableViewQuery)
            PopulateFieldList(selectedTableOrView, selectedField, cmbField, "", True, True)
            cmbField.SelectedIndex = cmbField.FindStringExact(Me.GetPassthrough("Field"))

        ElseIf (Not IsNothing(ParentCompositor) AndAlso ComponentDef.IsCompositorAttributeExisting(ParentCompositor.GetAttribute("Name", Nothing), "Table") AndAlso (ParentCompositor.GetAttribute("Table", Nothing) <> "")) Then
            PopulateTableList(ParentCompositor.GetAttribute("Table", Nothing), cmbTableViewQuery, True, True, True)

        Else
            PopulateTableList("", cmbTableViewQuery, True, True, True)
            PopulateFieldList("", "", cmbField, "FieldLabel", True, True)
        End If

        cmbScope.Items.Add(Me._listItemAllPages)
        cmbScope.Items.Add(Me._listItemCurrentPage)

        ' A saved scope attribute takes priority, and any non-empty value other than AllPages
        ' selects Current Page; with none saved, the node's ScopeParam decides the same way, so an
        ' empty ScopeParam also gives Current Page.
        fieldStatisticScopeAttr = GetAttribute("FieldStatisticScope")

        If (fieldStatisticScopeAttr <> "") Then
            If (fieldStatisticScopeAttr = "AllPages") Then
                cmbScope.SelectedItem = Me._listItemAllPages
            Else
                cmbScope.SelectedItem = Me._listItemCurrentPage
            End If
        Else
            If (Node.ScopeParam = "AllPages") Then
                cmbScope.SelectedItem = Me._listItemAllPages
            Else
                cmbScope.SelectedItem = Me._listItemCurrentPage
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the field list from the newly selected table; with no selection it refills with
    ''' empty arguments rather than leaving the previous table's fields.
    ''' </summary>
    Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTableViewQuery.SelectedValueChanged
        If cmbTableViewQuery.SelectedItem IsNot Nothing Then
            Dim selectedTableOrView As String
            Dim selectedField As String

            selectedTableOrView = ""
            selectedField = BinderUtils.GetSelectedItemValue(cmbTableViewQuery)
            PopulateFieldList(selectedTableOrView, selectedField, cmbField, "FieldLabel", True, True)

        Else
            Dim selectedTableOrView As String
            Dim selectedField As String

            selectedTableOrView = ""
            selectedField = ""
            PopulateFieldList(selectedTableOrView, selectedField, cmbField, "FieldLabel", True, True)

        End If

    End Sub

    ''' <summary>
    ''' Table and Field are stored as passthroughs and the scope as an attribute, matching what
    ''' InitializeBindableComponents reads back.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
        SetPassthrough("Table", BinderUtils.GetSelectedItemValue(cmbTableViewQuery), True)
        SetPassthrough("Field", BinderUtils.GetSelectedItemValue(cmbField), True)
        SetAttribute("FieldStatisticScope", BinderUtils.GetSelectedItemValue(cmbScope))

        MyBase.SaveBindings(deviceSize)
    End Sub

End Class
End Namespace
