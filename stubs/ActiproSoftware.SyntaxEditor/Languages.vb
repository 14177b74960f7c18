' Stands in for the ActiproSoftware.SyntaxEditor language classes. A language is named by its Key; a
' dynamic language is read from a definition of the form <SyntaxLanguage Key="CSharp" />. Languages
' name the text; the stand-in does not colour it.
Namespace ActiproSoftware.SyntaxEditor

    Public Class SyntaxLanguage
        Inherits System.ComponentModel.Component

        Public Sub New()
            Key = "PlainText"
        End Sub

        Public Property Key As String
    End Class

    Public Class InvalidLanguageDefinitionException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class HtmlDynamicSyntaxLanguage
        Inherits Addons.Dynamic.DynamicSyntaxLanguage
    End Class
End Namespace

Namespace ActiproSoftware.SyntaxEditor.Addons.Dynamic
    Public Class DynamicSyntaxLanguage
        Inherits SyntaxLanguage

        Private _definitionXml As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property DefinitionXml As String
            Get
                Return _definitionXml
            End Get
            Set(ByVal value As String)
                Dim definition As New System.Xml.XmlDocument()
                Try
                    definition.LoadXml(value)
                Catch ex As System.Xml.XmlException
                    Throw New InvalidLanguageDefinitionException("The language definition is not well-formed XML: " & ex.Message, ex)
                End Try
                Dim root As System.Xml.XmlElement = definition.DocumentElement
                ' Only the root's Key is read in this stub, so no language here tokenizes
                ' anything. A SyntaxEditor dynamic definition also carries the lexical states and
                ' patterns that drive highlighting, and those are ignored.
                If root.LocalName <> "SyntaxLanguage" OrElse root.GetAttribute("Key") = "" Then
                    Throw New InvalidLanguageDefinitionException("A language definition is a SyntaxLanguage element with a Key.", Nothing)
                End If
                Key = root.GetAttribute("Key")
                _definitionXml = value
            End Set
        End Property
    End Class
End Namespace

Namespace ActiproSoftware.SyntaxEditor.Addons.VB
    Public Class VBSyntaxLanguage
        Inherits SyntaxLanguage

        Public Sub New()
            Key = "VB"
        End Sub
    End Class
End Namespace

Namespace ActiproSoftware.SyntaxEditor.Addons.CSharp
    Public Class CSharpSyntaxLanguage
        Inherits SyntaxLanguage

        Public Sub New()
            Key = "CSharp"
        End Sub
    End Class
End Namespace

Namespace ActiproSoftware.SyntaxEditor.Addons.Xml
    Public Class XmlSyntaxLanguage
        Inherits SyntaxLanguage

        Public Sub New()
            Key = "XML"
        End Sub
    End Class
End Namespace
