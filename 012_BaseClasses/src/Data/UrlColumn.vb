Imports BaseClasses.Data.SqlProvider

Namespace Data
    <Serializable()> _
    Public Class UrlColumn
        Inherits StringColumn

#Region "Constructors"

        ''' <summary>
        ''' Comma-separated protocol names used by ValidateUrl. Each name must also be one of the
        ''' five that its Select Case maps to a Uri scheme, or URLs matching it are rejected.
        ''' </summary>
        Public Shared ReadOnly ALL_PROTOCOLS As String = "http,https,ftp,mailto,news"

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.Web_Url
            End Get
        End Property

        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
        End Sub

        Public Overrides Function Clone() As Object
            Dim newColumn As New UrlColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize, Me.GetConstraintString, Me.GetOperators, "")
            newColumn.InitializePropertiesFromColumn(Me)
            Return newColumn
        End Function

#End Region

#Region "Column Value Manipulation"

        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            If IsNothing(newValue) Then
                Return False
            End If
            If Not MyBase.IsValidValue(newValue) Then
                Return False
            End If
            ' A null value has already passed the base check only if the column is optional, so it
            ' needs no URL test.
            If newValue.IsNull Then
                Return True
            Else
                Dim url As String = newValue.ToString
                If Not UrlColumn.ValidateUrl(url, UrlColumn.ALL_PROTOCOLS) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
            Try
                s = MyBase.ParseValue(s, format).ToString
                If (IsNothing(s) OrElse s = "") Then
                    Return New ColumnValue(s)
                Else
                    If (Not s.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith("http://", System.StringComparison.InvariantCulture)) AndAlso (Not s.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith("https://", System.StringComparison.InvariantCulture)) AndAlso (Not s.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith("ftp://", System.StringComparison.InvariantCulture)) AndAlso (Not s.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith("mailto:", System.StringComparison.InvariantCulture)) AndAlso (Not s.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith("news:", System.StringComparison.InvariantCulture)) Then
                        s = MyBase.ParseValue("http://", format).ToString & s
                    End If
                    Return New ColumnValue(s)
                End If
            Catch ex As Exception
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
        End Function

        Public Shared Function ValidateUrl( _
            ByVal urlParam As String, _
            ByVal acceptedProtocols As String) _
            As Boolean

            If IsNothing(urlParam) OrElse urlParam.Trim.Length < 1 Then
                Return False
            End If

            If IsNothing(acceptedProtocols) OrElse acceptedProtocols.Trim.Length < 1 Then
                acceptedProtocols = UrlColumn.ALL_PROTOCOLS
            End If

            Try
                urlParam = urlParam.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Dim splitProtocols As String = acceptedProtocols.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Dim protocols() As String = splitProtocols.Split(","c)
                Dim actual As String
                Dim passedInProtocol As String = Nothing

                For Each actual In protocols
                    If ((Not IsNothing(actual)) AndAlso (actual.Trim.Length > 0)) AndAlso urlParam.StartsWith(actual, System.StringComparison.InvariantCulture) Then
                        passedInProtocol = actual
                    End If
                Next

                If IsNothing(passedInProtocol) Then
                    Return False
                Else
                    ' System.Uri throws on text it cannot read as an absolute URI, such as
                    ' "http//x", and the Catch below turns that into False.
                    Dim urlValue As New System.Uri(urlParam)
                    Dim scheme As String
                    Select Case passedInProtocol

                        Case "http"

                            scheme = System.Uri.UriSchemeHttp

                        Case "https"

                            scheme = System.Uri.UriSchemeHttps

                        Case "ftp"

                            scheme = System.Uri.UriSchemeFtp

                        Case "mailto"

                            scheme = System.Uri.UriSchemeMailto

                        Case "news"

                            scheme = System.Uri.UriSchemeNews

                        Case Else
                            Return False
                    End Select
                    If urlValue.Scheme <> scheme Then
                        Return False
                    End If
                End If
            Catch
                Return False
            End Try

            Return True
        End Function

        Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object

            Return ParseVal(columnName, value, outType, Nothing)
        End Function

        Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object

            If Not UrlColumn.ValidateUrl(value, UrlColumn.ALL_PROTOCOLS) Then
                Throw New System.Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(columnName))
            End If

            Return value
        End Function

        Public Shared Shadows Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        Public Shared Shadows Function FormatVal(ByVal value As Object, ByVal format As String) As String
            ' A null value stays Nothing; any other value must be convertible to a string.
            Return CType(value, String)
        End Function


#End Region

    End Class

End Namespace
