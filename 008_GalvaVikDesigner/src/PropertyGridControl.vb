' Extends the WinForms PropertyGrid so the object it edits can be exchanged as XML. Assigning
' Document deserializes the XML into a new instance of the currently selected object's type and
' selects it. Reading Document serializes the selected object back, so an object of the right type
' must be selected before XML is loaded. LoadXmlFile and SaveXmlFile wrap that property for files,
' and the shared helpers serialize and deserialize any object with XmlSerializer. The first time
' the grid's third child control gets focus, it sends simulated arrow key presses whose count
' depends on LeftColumnWidthRatio.
Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports BaseClasses.Design
Imports BaseClasses.Design.PropertyGrid


''' <summary>
''' The Property Browser control.
''' </summary>
Public Class PropertyGridControl
    Inherits System.Windows.Forms.PropertyGrid

#Region " Class Member Declarations "
    ''' <summary>
    ''' Last XML passed through Document; it is rebuilt from SelectedObject on every read, so it
    ''' does not follow edits between reads.
    ''' </summary>
    Private m_document As System.Xml.XmlDocument
#End Region

#Region "Constructors"
    Public Sub New()
        InitializeComponent()
        ' Index 2 depends on the child order the base PropertyGrid creates; focus on that child
        ' triggers gridColmnGetFocus.
        AddHandler Me.Controls.Item(2).GotFocus, AddressOf Me.gridColmnGetFocus

    End Sub

#End Region

    <Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Document() As System.Xml.XmlDocument
        Get
            ' Serializing on each read keeps the returned document in step with edits made in the
            ' grid; SelectedObject must not be Nothing here.
            SaveXmlDocument()
            Return m_document
        End Get
        Set(ByVal value As System.Xml.XmlDocument)
            m_document = value
            ' Nothing clears the selection; otherwise the XML is deserialized as the type of the
            ' object that is already selected.
            LoadXmlDocument()
        End Set
    End Property

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'PropertyBrowserControl
        '
        Me.CommandsVisibleIfAvailable = True
        Me.HelpVisible = True
        Me.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.ToolbarVisible = True
        Me.ResumeLayout(True)

    End Sub


    Private Sub SaveXmlDocument()
        Dim type As System.Type = Me.SelectedObject.GetType()
        Dim sWriter As New System.IO.StringWriter()
        Try
            Dim xmlserialize As New System.Xml.Serialization.XmlSerializer(type)
            Dim writer As New System.Xml.XmlTextWriter(sWriter)
            xmlserialize.Serialize(writer, Me.SelectedObject)
        Catch ex As Exception
            Throw
        End Try
        ' A new document is built on every read, so documents returned earlier are not changed by
        ' later reads.
        Me.m_document = New System.Xml.XmlDocument()
        Me.m_document.LoadXml(sWriter.ToString())

    End Sub

    Private Sub LoadXmlDocument()
        If (Me.m_document Is Nothing) Then
            Me.SelectedObject = Nothing
            Return
        End If

        ' Without a selected object there is no type to deserialize into, so the document is
        ' stored but the grid stays unchanged.
        If (Me.SelectedObject Is Nothing) Then
            Return
        End If
        Dim type As System.Type = Me.SelectedObject.GetType()
        Dim result As Object = Nothing
        Try
            Dim xmlserialize As New System.Xml.Serialization.XmlSerializer(type)
            Dim sReader As New System.IO.StringReader(Me.m_document.OuterXml)
            result = xmlserialize.Deserialize(sReader)
        Catch ex As Exception
            ' XmlSerializer usually wraps the real parse error in an outer exception, so the inner
            ' message is shown when there is one; the previous selection is kept.
            MessageBox.Show(If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
            Return
        End Try

        ' The grid now edits a fresh instance, and ExpandAllGridItems opens every nested item.
        Me.SelectedObject = result
        ExpandAllGridItems()

    End Sub

    Public Sub LoadXmlFile(ByVal xmlfile As String)
        Dim xmlDoc As New System.Xml.XmlDocument
        ' With no XmlResolver, external resources referenced by the file are not fetched while
        ' loading.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(xmlfile)
        Me.Document = xmlDoc
    End Sub

    Public Sub SaveXmlFile(ByVal xmlfile As String)
        Dim xmlDoc As System.Xml.XmlDocument
        ' Reading Document serializes the current selection, so the file receives the edited
        ' values.
        xmlDoc = Me.Document
        xmlDoc.Save(xmlfile)
    End Sub


    Public Sub SortClick_handler(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PropertySortChanged
        ' Copies the grid's sort mode into CustomConverter's shared SortType each time the user
        ' changes it.
        CustomConverter.SortType = Me.PropertySort
    End Sub

    ''' <summary>
    ''' A value of 0.5 means no arrow presses; gridColmnGetFocus reads it only on its first run.
    ''' </summary>
    Public Property LeftColumnWidthRatio() As Double
        Get
            Return mRatio
        End Get
        Set(ByVal Value As Double)
            mRatio = Value
        End Set
    End Property

    Private mRatio As Double = 0.5

    ''' <summary>
    ''' Win32 keybd_event synthesizes keyboard input: flag 0 presses a key and flag 2
    ''' (KEYEVENTF_KEYUP) releases it.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As UInt32, ByVal dwExtraInfo As UIntPtr)

    ''' <summary>
    ''' Set after the first focus, so the arrow presses are sent only once for each control
    ''' instance.
    ''' </summary>
    Private adjustedRatio As Boolean = False
    Private Sub gridColmnGetFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim idealPosition As Integer = Controls.Item(2).Width
        ' Example: width 300 and ratio 0.8 give diff = CInt(300 * 0.3) = 90 and incre = 30
        ' presses; a ratio of exactly 0.5 gives none.
        Dim diff As Integer = CInt(idealPosition * System.Math.Abs(mRatio - 0.5))
        Dim incre As Integer = CInt(diff / 3)

        ' Control is pressed here and released at the end on every focus, even after adjustedRatio
        ' is set.
        keybd_event(Keys.ControlKey, Keys.Tab, 0, System.UIntPtr.Zero)

        If adjustedRatio = False Then
            Dim i As Integer = 0
            ' Ratios above 0.5 send Right presses and ratios below 0.5 send Left presses, each
            ' pressed and released.
            If (Me.mRatio > 0.5) Then
                While i < incre
                    keybd_event(Keys.Right, Keys.Tab, 0, System.UIntPtr.Zero)
                    keybd_event(Keys.Right, Keys.Tab, 2, System.UIntPtr.Zero)
                    i += 1
                End While

            ElseIf (Me.mRatio < 0.5) Then
                While i < incre
                    keybd_event(Keys.Left, Keys.Tab, 0, System.UIntPtr.Zero)
                    keybd_event(Keys.Left, Keys.Tab, 2, System.UIntPtr.Zero)
                    i += 1
                End While
            End If
            adjustedRatio = True
        End If

        keybd_event(Keys.ControlKey, Keys.Tab, 2, System.UIntPtr.Zero)

    End Sub

    Public Shared Sub SerializeToXML(ByVal o As Object, ByVal path As String)

        Dim type As System.Type = o.GetType()
        Dim sWriter As New System.IO.StringWriter()
        Try
            Dim xmlserialize As New System.Xml.Serialization.XmlSerializer(type)
            Dim writer As New System.Xml.XmlTextWriter(sWriter)
            xmlserialize.Serialize(writer, o)
            ' Written as UTF-16, which matches the utf-16 declaration that a StringWriter puts in
            ' the XML; exceptions reach the caller.
            System.IO.File.WriteAllText(path, sWriter.ToString(), System.Text.Encoding.Unicode)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Shared Function SerializeToXMLDocument(ByVal o As Object) As System.Xml.XmlDocument
        Dim serializer As New System.Xml.Serialization.XmlSerializer(o.GetType())

        ' writing the serialized form to a MemoryStream as UTF-8 because StringWriter appends this XML to the serialized output: 
        ' <?xml version="1.0" encoding="utf-16"?>
        Dim stream As New System.IO.MemoryStream()

        ' Indented UTF-8 output; the bytes are decoded back into a string below before they are
        ' parsed.
        Dim memoryWriter As New System.Xml.XmlTextWriter(stream, New System.Text.UTF8Encoding)
        memoryWriter.Formatting = System.Xml.Formatting.Indented
        memoryWriter.IndentChar = " "c
        memoryWriter.Indentation = 5

        Dim savedException As Exception = Nothing
        Try
            serializer.Serialize(memoryWriter, o)

            Dim doc As New System.Xml.XmlDocument()
            Dim serializedString As String = System.Text.Encoding.UTF8.GetString(stream.ToArray())
            doc.LoadXml(serializedString)

            Return doc
        Catch ex As Exception
            ' The exception is held so that the writer and the stream are closed in Finally before
            ' it is thrown again.
            savedException = ex
        Finally
            memoryWriter.Close()
            stream.Close()

            If Not savedException Is Nothing Then
                Throw savedException
            End If
        End Try

        Return Nothing
    End Function


    Public Shared Function DeserializeFromXML(ByVal type As System.Type, ByVal xml As System.Xml.XmlDocument) As Object
        Dim xmlserialize As New System.Xml.Serialization.XmlSerializer(type)

        ' read in the serialized form
        Dim serializedString As String = xml.OuterXml.ToString()

        ' The document text is re-encoded as UTF-8 bytes so XmlTextReader can read it from a
        ' stream; with the resolver disabled, no external resources are loaded.
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(serializedString)
        Dim stream As New System.IO.MemoryStream(bytes)
        Dim reader As System.Xml.XmlReader = New System.Xml.XmlTextReader(stream) With {.XmlResolver = Nothing}

        Dim savedException As Exception = Nothing
        Try
            Dim obj As Object = xmlserialize.Deserialize(reader)
            Return obj
        Catch ex As Exception
            savedException = ex
        Finally
            reader.Close()

            ' Thrown again only after the reader is closed; on success, the Return inside Try
            ' provides the result.
            If Not savedException Is Nothing Then
                Throw savedException
            End If
        End Try

        Return Nothing
    End Function

    Public Shared Function DeserializeFromXML(ByVal type As System.Type, ByVal path As String) As Object
        Dim xml As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        ' Loads the file without external resolution, then hands it to the document overload.
        xml.XmlResolver = Nothing
        xml.Load(path)
        Return DeserializeFromXML(type, xml)
    End Function

End Class
