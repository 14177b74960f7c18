' Defines a drop item for a third-party control, carrying its name, the file it came from, the
' HTML to insert and an optional ButtonDescriptors.ff payload. Its tag prototype is the stored
' HTML itself rather than a tag built from the name. Its drop rule depends on the row section:
' detail sections are refused whatever the allow flag says. Clone builds a new item through the
' constructor from the same values, passing along the same file info and payload references.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Friend Class ThirdPartyDragDrop
    Inherits DesignerBase

    Private Class ThirdPartyDropItem
        Implements IDragNDropObject

        ''' <summary>
        ''' The payload is assigned only when one is passed; otherwise the field keeps its Nothing
        ''' initializer.
        ''' </summary>
        Public Sub New(ByVal controlName As String, ByVal fileInfo As System.IO.FileInfo, ByVal htmlText As String, ByVal allowDrop As Boolean, Optional ByVal pLoad As ButtonDescriptors.ff = Nothing)

            multihomeName = controlName
            multihomeHtml = htmlText
            multihomeFileInfo = fileInfo
            multihomeCanDrop = allowDrop
            If Not pLoad Is Nothing Then
                multihomePayload = pLoad
            End If

        End Sub

        Friend Property ItemName() As String
            Get
                Return multihomeName
            End Get
            Set(ByVal newValue As String)
                multihomeName = newValue
            End Set
        End Property
        Private multihomeName As String

        Friend Property Html() As String
            Get
                Return multihomeHtml
            End Get
            Set(ByVal newValue As String)
                multihomeHtml = newValue
            End Set
        End Property
        Private multihomeHtml As String = ""

        ''' <summary>
        ''' Detail sections always refuse the drop; every other section returns the allow flag set
        ''' at construction or carried over by Clone.
        ''' </summary>
        Friend Function CanDrop(ByVal sectionName As RowSectionType) As Boolean
            Select Case sectionName
                Case RowSectionType.Detail
                    Return False
                Case Else
                    Return multihomeCanDrop

            End Select
        End Function
        ''' <summary>
        ''' Private explicit implementation that forwards to the Friend CanDrop, so calls through
        ''' IDragNDropObject and direct calls follow the same detail-section rule.
        ''' </summary>
        Private Function _CanDrop(ByVal sectionName As RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
            Return CanDrop(sectionName)
        End Function

        Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
            Get
                Dim nArr(0) As String
                nArr(0) = multihomeName
                Return nArr
            End Get
        End Property

        Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
            Get
                Return Nothing

            End Get

        End Property

        Friend ReadOnly Property SourceFile() As System.IO.FileInfo
            Get
                Return multihomeFileInfo
            End Get
        End Property
        Private multihomeFileInfo As System.IO.FileInfo

        Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
            Get
                Return "ThirdParty"
            End Get
        End Property

        Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
            Get
                Return multihomePayload
            End Get
        End Property

        ''' <summary>
        ''' The stored HTML is the only element, so the dropped text is exactly what was passed in
        ''' or later set through Html.
        ''' </summary>
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
            Get
                Dim retArr(0) As String
                retArr(0) = multihomeHtml
                Return retArr
            End Get
        End Property
        Private multihomePayload As ButtonDescriptors.ff = Nothing

        Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
            Get
                Return multihomeTableName
            End Get
        End Property
        Private multihomeTableName As String

        Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
            Get
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' Copies through the constructor, so a Nothing payload stays Nothing; name, HTML and flag
        ''' are copied as values, while the FileInfo and payload objects are the same references as
        ''' in the original.
        ''' </summary>
        Friend Function Clone() As ThirdPartyDropItem
            Dim retPayload As New ThirdPartyDropItem(multihomeName, multihomeFileInfo, multihomeHtml, multihomeCanDrop, multihomePayload)
            Return retPayload

        End Function

        ''' <summary>
        ''' Allow flag read by CanDrop; Dim at class level declares a private field.
        ''' </summary>
        Dim multihomeCanDrop As Boolean

    End Class

End Class
