' Converts ASP.NET ListItemCollection objects to and from the dictionary form used by
' JavaScriptSerializer, once the converter is registered with a serializer. Serialize writes a
' single "List" entry holding one Value/Text dictionary per item. Deserialize reads exactly that
' shape back, so the two methods must keep their key names in step.
Imports BaseClasses
Imports System.Collections.ObjectModel

Namespace Global.System.Web.Script.Serialization

    Public Class ListItemCollectionConverter
        Inherits JavaScriptConverter

        Public Overrides ReadOnly Property SupportedTypes() As System.Collections.Generic.IEnumerable(Of System.Type)
            Get
                ' Only ListItemCollection is claimed, so the serializer hands this converter that
                ' type alone.
                Return New ReadOnlyCollection(Of Type)(New List(Of Type)( _
                    New Type() {GetType(System.Web.UI.WebControls.ListItemCollection)}))
            End Get
        End Property

        Public Overloads Overrides Function Serialize(ByVal obj As Object, ByVal serializer As JavaScriptSerializer) As System.Collections.Generic.IDictionary(Of String, Object)
            Dim objList As System.Web.UI.WebControls.ListItemCollection = CType(obj, System.Web.UI.WebControls.ListItemCollection)
            ' A null input produces an empty dictionary, not one holding an empty "List".
            If Not (objList Is Nothing) Then
                Dim dicList As New Generic.Dictionary(Of String, Object)

                Dim list As New ArrayList
                For Each obj1 As System.Web.UI.WebControls.ListItem In objList
                    Dim dict1 As New Generic.Dictionary(Of String, Object)
                    ' Only Value and Text are carried; Selected, Enabled and any attributes of the
                    ' item are dropped.
                    dict1.Add("Value", obj1.Value)
                    dict1.Add("Text", obj1.Text)
                    list.Add(dict1)
                Next

                dicList("List") = list
                Return dicList
            End If

            Return New Generic.Dictionary(Of String, Object)
        End Function

        Public Overrides Function Deserialize(ByVal dictionary As System.Collections.Generic.IDictionary(Of String, Object), ByVal type As System.Type, ByVal serializer As JavaScriptSerializer) As Object
            If dictionary Is Nothing Then
                Throw New ArgumentNullException("dictionary")
            End If

            If (type Is GetType(System.Web.UI.WebControls.ListItemCollection)) Then
                Dim objList As New System.Web.UI.WebControls.ListItemCollection

                ' Relies on the "List" key written by Serialize; a missing key throws, and the
                ' serializer delivers the JSON array as an ArrayList.
                Dim list As ArrayList = CType(dictionary("List"), ArrayList)
                For i As Integer = 0 To list.Count - 1
                    objList.Add(serializer.ConvertToType(Of System.Web.UI.WebControls.ListItem)(list(i)))
                Next
                Return objList
            End If

            Return Nothing
        End Function
    End Class
End Namespace
