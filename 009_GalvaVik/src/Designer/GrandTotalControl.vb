' Holds three string settings of a grand-total control, each defaulting to an empty string, in the
' XML-serializable property-over-field shape used by the other control classes. Initialise copies
' each string from another instance unless that string is Nothing.
Namespace Designer

'<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class GrandTotalControl

    '<remarks/>
    Public Property FieldName() As String
        Get
            Return Me.fieldNameField
        End Get
        Set(ByVal value As String)
            Me.fieldNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '<remarks/>
    Public Property TableName() As String
        Get
            Return Me.tableNameField
        End Get
        Set(ByVal value As String)
            Me.tableNameField = value
        End Set
    End Property

    Private fieldNameField As String = ""
    Private nameField As String = ""
    Private tableNameField As String = ""


    Friend Sub Initialise(ByVal tctrl As GrandTotalControl)

        ' A Nothing source leaves every value untouched.
        If IsNothing(tctrl) Then
            Return
        End If

        Dim s As String

        ' An empty string is not Nothing, so "" on the source overwrites this instance's value.
        s = tctrl.FieldName
        If Not IsNothing(s) Then
            Me.FieldName = s
        End If

        s = tctrl.Name
        If Not IsNothing(s) Then
            Me.Name = s
        End If

        s = tctrl.TableName
        If Not IsNothing(s) Then
            Me.TableName = s
        End If

    End Sub

End Class

End Namespace
