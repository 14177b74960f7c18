' Holds the stored settings of a page search control as XML-serializable properties over defaulted
' fields: names, the list of field names to search, case sensitivity and an operator. A
' constructor taking a name and a table chains to the parameterless constructor that the
' serializer needs. Initialise copies another instance's values onto this one and gives it its own
' copy of the Fields array.
Namespace Designer

'<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class PageSearchControl

    ''' <summary>
    ''' XmlSerializer requires a public parameterless constructor, and declaring the Friend
    ''' constructor below removes the implicit one, so this constructor has to stay.
    ''' </summary>
    Public Sub New()
    End Sub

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
    Public Property Index() As Int32
        Get
            Return Me.indexField
        End Get
        Set(ByVal value As Int32)
            Me.indexField = value
        End Set
    End Property

    '<remarks/>
    Public Property ParentName() As String
        Get
            Return Me.parentNameField
        End Get
        Set(ByVal value As String)
            Me.parentNameField = value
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

    '<remarks/>
    Public Property SearchButtonName() As String
        Get
            Return Me.searchButtonNameField
        End Get
        Set(ByVal value As String)
            Me.searchButtonNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property SearchForText() As String
        Get
            Return Me.searchForTextField
        End Get
        Set(ByVal value As String)
            Me.searchForTextField = value
        End Set
    End Property

    '<remarks/>
    <Xml.Serialization.XmlArrayItem("Field", IsNullable:=False)> _
    Public Property Fields() As String()
        Get
            ' Serialized as a Fields element with one Field child per name; a Nothing array writes
            ' no element.
            Return Me.fieldsField
        End Get
        Set(ByVal value As String())
            Me.fieldsField = value
        End Set
    End Property

    '<remarks/>
    Public Property IsCaseSensitive() As Boolean
        Get
            Return Me.isCaseSensitiveField
        End Get
        Set(ByVal value As Boolean)
            Me.isCaseSensitiveField = value
        End Set
    End Property

    '<remarks/>
    Public Property [Operator]() As String
        Get
            Return Me.operatorField
        End Get
        Set(ByVal value As String)
            Me.operatorField = value
        End Set
    End Property

    Private nameField As String = ""
    Private indexField As Integer = 0
    Private parentNameField As String = ""
    Private tableNameField As String = ""
    Private searchButtonNameField As String = ""
    Private searchForTextField As String = ""
    Private fieldsField() As String
    Private isCaseSensitiveField As Boolean = False
    ''' <summary>
    ''' A new instance uses the "Contains" operator with IsCaseSensitive False until something
    ''' changes them.
    ''' </summary>
    Private operatorField As String = "Contains"

    'Add new fields here
    'remember to edit the Initialise method below(if needed, eg for all simple types)

    Friend Sub New(ByVal ctrlName As String, ByVal tblName As String)
        Me.New()
        Me.Name = ctrlName
        Me.TableName = tblName
    End Sub

    Friend Sub Initialise(ByVal tctrl As PageSearchControl)

        ' A Nothing source returns with no changes.
        If IsNothing(tctrl) Then
            Return
        End If

        Dim s As String
        Dim ss() As String
        Dim b As Boolean
        Dim i As Integer

        ss = tctrl.Fields
        If Not IsNothing(s) Then
            Me.Fields = ss
        End If

        'List Box values should not be carried over to the dependent ListBox 
        Me.Fields = Nothing 'trigger add in UI

        ' Fields ends up as a new array of the same length with the source's strings copied in, so
        ' resizing or replacing entries later does not touch the source's array; a Nothing or
        ' empty source list leaves Fields as Nothing. For example, a source of three names gives a
        ' new array of length 3, with indexes 0 to 2.
        If Not IsNothing(tctrl.Fields) AndAlso tctrl.Fields.Length > 0 Then
            Me.Fields = Array.CreateInstance(GetType(String), tctrl.Fields.Length)
            For idx As Integer = 0 To tctrl.Fields.Length - 1
                Me.Fields(idx) = tctrl.Fields(idx)
            Next
        End If

        ' Index and IsCaseSensitive are value types, so the IsNothing checks never stop the copy,
        ' and 0 and False overwrite this instance's values too.
        i = tctrl.Index
        If Not IsNothing(i) Then
            Me.Index = i
        End If

        b = tctrl.IsCaseSensitive
        If Not IsNothing(b) Then
            Me.IsCaseSensitive = b
        End If

        s = tctrl.Name
        If Not IsNothing(s) Then
            Me.Name = s
        End If

        ' Operator is copied only when it is not Nothing, so a source still on its default copies
        ' "Contains" as well.
        s = tctrl.Operator
        If Not IsNothing(s) Then
            Me.Operator = s
        End If

        s = tctrl.ParentName
        If Not IsNothing(s) Then
            Me.ParentName = s
        End If

        s = tctrl.SearchButtonName
        If Not IsNothing(s) Then
            Me.SearchButtonName = s
        End If

        s = tctrl.SearchForText
        If Not IsNothing(s) Then
            Me.SearchForText = s
        End If

        s = tctrl.TableName
        If Not IsNothing(s) Then
            Me.TableName = s
        End If

    End Sub
End Class

End Namespace
