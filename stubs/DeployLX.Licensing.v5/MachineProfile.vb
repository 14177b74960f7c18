' Stand-in for DeployLX.Licensing.v5.MachineProfile: the profile of this machine, whose Hash identifies it
' (a digest of the machine name, domain, operating system and processor count, in dash-separated groups).
Imports System.Security.Cryptography
Imports System.Text

Namespace DeployLX.Licensing.v5

    Public Class MachineProfile
        Private Shared _profile As MachineProfile

        Public Shared ReadOnly Property Profile As MachineProfile
            Get
                If _profile Is Nothing Then _profile = New MachineProfile()
                Return _profile
            End Get
        End Property

        Public ReadOnly Property Hash As String

        Private Sub New()
            Dim facts As String = String.Join("|", Environment.MachineName, Environment.UserDomainName,
                                              Environment.OSVersion.VersionString, Environment.ProcessorCount)
            Dim digest As String
            Using sha As SHA1 = SHA1.Create()
                digest = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(facts))).Replace("-", "")
            End Using
            Dim groups As New List(Of String)
            For i As Integer = 0 To digest.Length - 5 Step 5
                groups.Add(digest.Substring(i, 5))
            Next
            Hash = String.Join("-", groups)
        End Sub
    End Class

End Namespace
