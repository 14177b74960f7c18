Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Namespace Utils

''' <summary>
''' Symmetric encryption of strings with one of the framework's providers. The result is Base64
''' text (URL-encoded on request); a string key is turned into the provider's key and IV by
''' hashing, the application's key is ApplicationSettings.DefaultEncryptionKey.
''' </summary>
Public Class Crypto

    Public Enum Providers
        DES
        TripleDES
        RC2
        Rijndael
    End Enum

    Private _Provider As Providers

    ''' <summary>
    ''' Uses the application's DefaultEncryptionProvider.
    ''' </summary>
    Public Sub New()
        Me.New(Configuration.ApplicationSettings.Current.DefaultEncryptionProvider)
    End Sub

    Public Sub New(ByVal provider As Providers)
        Me._Provider = provider
    End Sub

    ''' <summary>
    ''' Encrypts source with a key given as text.
    ''' </summary>
    Public Function Encrypt(ByVal source As String, ByVal key As String, ByVal urlEncode As Boolean) As String
        Return Me.Encrypt(source, Encoding.UTF8.GetBytes(If(key, "")), urlEncode)
    End Function

    ''' <summary>
    ''' Encrypts source with the application's key; with includeSession the current session ID is
    ''' part of the key, so the text can be read back only in the same session.
    ''' </summary>
    Public Function Encrypt(ByVal source As String, ByVal includeSession As Boolean, ByVal urlEncode As Boolean) As String
        Return Me.Encrypt(source, ApplicationKey(includeSession), urlEncode)
    End Function

    Public Function Decrypt(ByVal source As String, ByVal key As String, ByVal urlDecode As Boolean) As String
        Return Me.Decrypt(source, Encoding.UTF8.GetBytes(If(key, "")), urlDecode)
    End Function

    ''' <summary>
    ''' Reads back the URL-encoded text Encrypt(source, includeSession, True) made.
    ''' </summary>
    Public Function Decrypt(ByVal source As String, ByVal includeSession As Boolean) As String
        Return Me.Decrypt(source, ApplicationKey(includeSession), True)
    End Function

    Private Function Encrypt(ByVal source As String, ByVal key As Byte(), ByVal urlEncode As Boolean) As String
        If source Is Nothing Then Return Nothing
        Dim data As Byte() = Encoding.UTF8.GetBytes(source)
        Using algorithm As SymmetricAlgorithm = Me.CreateAlgorithm(key)
            Using transform As ICryptoTransform = algorithm.CreateEncryptor()
                Dim result As String = Convert.ToBase64String(transform.TransformFinalBlock(data, 0, data.Length))
                If urlEncode Then result = HttpUtility.UrlEncode(result)
                Return result
            End Using
        End Using
    End Function

    Private Function Decrypt(ByVal source As String, ByVal key As Byte(), ByVal urlDecode As Boolean) As String
        If source Is Nothing Then Return Nothing
        If urlDecode Then source = HttpUtility.UrlDecode(source)
        Dim data As Byte() = Convert.FromBase64String(source)
        Using algorithm As SymmetricAlgorithm = Me.CreateAlgorithm(key)
            Using transform As ICryptoTransform = algorithm.CreateDecryptor()
                Return Encoding.UTF8.GetString(transform.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Using
    End Function

    Private Shared Function ApplicationKey(ByVal includeSession As Boolean) As Byte()
        Dim key As New List(Of Byte)(Configuration.ApplicationSettings.Current.DefaultEncryptionKey)
        If includeSession AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then
            key.AddRange(Encoding.UTF8.GetBytes(HttpContext.Current.Session.SessionID))
        End If
        Return key.ToArray()
    End Function

    ''' <summary>
    ''' The provider with key and IV taken from the SHA-256 hash of the key bytes (key first, IV
    ''' from the following bytes, wrapping round).
    ''' </summary>
    Private Function CreateAlgorithm(ByVal key As Byte()) As SymmetricAlgorithm
        Dim algorithm As SymmetricAlgorithm
        Select Case Me._Provider
            Case Providers.TripleDES
                algorithm = New TripleDESCryptoServiceProvider()
            Case Providers.RC2
                algorithm = New RC2CryptoServiceProvider()
            Case Providers.Rijndael
                algorithm = New RijndaelManaged()
            Case Else
                algorithm = New DESCryptoServiceProvider()
        End Select
        Dim hash As Byte()
        Using sha As SHA256 = SHA256.Create()
            hash = sha.ComputeHash(key)
        End Using
        Dim keyBytes(algorithm.KeySize \ 8 - 1) As Byte
        Dim ivBytes(algorithm.BlockSize \ 8 - 1) As Byte
        For i As Integer = 0 To keyBytes.Length - 1
            keyBytes(i) = hash(i Mod hash.Length)
        Next
        For i As Integer = 0 To ivBytes.Length - 1
            ivBytes(i) = hash((keyBytes.Length + i) Mod hash.Length)
        Next
        algorithm.Key = keyBytes
        algorithm.IV = ivBytes
        Return algorithm
    End Function

End Class

''' <summary>
''' Shared text settings of the utilities.
''' </summary>
Public Module TextSettings
    ''' <summary>
    ''' Put between the display column values of a foreign key.
    ''' </summary>
    Public Const ListSeparator As String = ", "
End Module

End Namespace
