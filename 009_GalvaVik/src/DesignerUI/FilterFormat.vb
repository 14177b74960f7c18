' Groups a pattern string and a label with a PageBuilder.FilterInfo.FilterFormatType value, as
' plain get/set properties over Friend fields that store values unchanged and never validate the
' pattern.
Option Strict Off
Option Explicit On 


Imports GalvaVik.Logging

Namespace DesignerUI
    Friend Class FilterFormat
        Friend Property Pattern() As String
            Get
                Return PatternValue
            End Get
            Set(ByVal Value As String)
                PatternValue = Value

            End Set
        End Property
        Friend PatternValue As String

        Friend Property Label() As String
            Get
                Return LabelValue
            End Get
            Set(ByVal Value As String)
                LabelValue = Value
            End Set
        End Property
        Friend LabelValue As String


        ''' <summary>
        ''' FormatValue is an enum field, so until assigned it holds the enum's zero value,
        ''' whichever member that is.
        ''' </summary>
        Friend Property Format() As PageBuilder.FilterInfo.FilterFormatType
            Get
                Return FormatValue
            End Get
            Set(ByVal Value As PageBuilder.FilterInfo.FilterFormatType)
                FormatValue = Value
            End Set
        End Property
        Friend FormatValue As PageBuilder.FilterInfo.FilterFormatType


    End Class
End Namespace
