' Holds only string constants naming the XML tags of a code customization document, plus
' assembly-wide Friend fields for an XmlDocument and values of the kinds those tags name. Nothing
' is initialized here, so each field is Nothing, False or zero until assigned.
Namespace Designer

    Friend Class CodeCustomizationDefinition

        ''' <summary>
        ''' XML names are matched case-sensitively, so values such as HTML and DLL, whose case
        ''' differs from their constant names, should be used through these constants.
        ''' </summary>
        Friend Const CodeCustomizationTag As String = "CodeCustomization"
        Friend Const ControlNameTag As String = "ControlName"
        Friend Const ProviderTag As String = "Provider"
        Friend Const ToolDescriptionTag As String = "ToolDescription"
        Friend Const VersionTag As String = "Version"
        Friend Const TypeTag As String = "Type"
        Friend Const ClassTag As String = "Class"
        Friend Const DescriptionTag As String = "Description"
        Friend Const FinishDescriptionTag As String = "FinishDescription"
        Friend Const CustomizationsTag As String = "Customizations"
        Friend Const CodeTag As String = "Code"
        Friend Const SubstitutionsTag As String = "Substitutions"
        Friend Const HtmlTag As String = "HTML"
        Friend Const BindingsTag As String = "Bindings"
        Friend Const AppliesToTag As String = "AppliesTo"
        Friend Const DllTag As String = "DLL"
        Friend Const ResourcesTag As String = "Resources"
        Friend Const StylesTag As String = "Styles"

        Friend _xmlDocument As System.Xml.XmlDocument

        ''' <summary>
        ''' Prefix and suffix enclose a key, as in ${Key}; the prefix is two characters and the
        ''' suffix one, so trimming a token must use each constant's own length.
        ''' </summary>
        Friend Const SubstitutionPrefix As String = "${"
        Friend Const SubstitutionSuffix As String = "}"

        Friend _filePath As String
        ''' <summary>
        ''' Hashtable and ArrayList fields hold Object entries, so readers must cast each value to
        ''' its expected type.
        ''' </summary>
        Friend _substitutions As Hashtable
        Friend _bindings As Hashtable
        Friend _dlls As ArrayList
        Friend _resources As Hashtable
        Friend _appliesTo As String
        Friend _customizations As List(Of CustomizationSection)
        Friend _controlName As String
        Friend _isLoaded As Boolean
        Friend _provider As String
        Friend _toolDescription As String
        Friend _version As String
        Friend _type As String
        Friend _className As String
        Friend _description As String
        Friend _finishDescription As String
        Friend _codeItems As ArrayList
        Friend _htmlItems As ArrayList
        Friend _styles As ArrayList
        Friend _substitutionItems As ArrayList
        ''' <summary>
        ''' Kept apart from _customizations, so nothing here keeps it equal to that list's Count.
        ''' </summary>
        Friend _customizationCount As Integer
        Friend _errors As ArrayList
        Friend _warnings As ArrayList
        Friend _properties As Hashtable
        Friend _folderPath As String
        Friend _codeFiles As Hashtable

    End Class

End Namespace
