' In place of an unknown layout tag, writes an ASP.NET server-side comment that names the tag's
' prefix, type and Name and the layout file path. The server-side comment keeps the error in the
' generated markup without emitting a control.
Imports GalvaVik.Designer.LayoutDefinition

Namespace Designer.MigrationCodeGenerator
Class ImlUnrecognized
   Inherits ImlComponent

   Friend Sub New()
      MyBase.New()
      Me.BaseClassType = Nothing
   End Sub

   Protected Overrides Sub RenderPrimaryTag()
      Dim error_message As String
      Const fmt_string As String = "<%--{0}Layout error: Invalid tag type: The {1}:{2} Name=""{3}"" tag is invalid.{0}" & _
                                    "Please check layout file ""{4}"".{0}--%>"

      ' Format slots: {0} is a line break, {1} the tag prefix, {2} the tag type, {3} the component
      ' name and {4} the layout file path.
      error_message = String.Format(fmt_string, vbCrLf, ImlTagPrefix, ImlTagType, ComponentName, Me.InstanceDefinition.GetLayoutPath())

      uiWriter.Write(error_message)
   End Sub

   Friend Overrides Function IsBindingExisting() As Boolean
      Return True
   End Function
End Class
End Namespace
