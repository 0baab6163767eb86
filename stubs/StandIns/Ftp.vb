' Stand-in for the licensed FTP component EnterpriseDT.Net.Ftp.ExFTPConnection. Its licence check
' stays in force: no key is accepted, so Connect always refuses before any connection is attempted
' and no address is ever contacted.
Namespace EnterpriseDT.Net.Ftp
    Public Class FTPLicenseException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ExFTPConnection
        Implements IDisposable

        Public Property ServerAddress As String
        Public Property ServerPort As Integer = 21
        Public Property UserName As String
        Public Property Password As String
        ''' <summary>Milliseconds.</summary>
        Public Property Timeout As Integer
        Public Property LicenseOwner As String
        Public Property LicenseKey As String

        ''' <summary>Always False: no connection is ever made.</summary>
        Public ReadOnly Property IsConnected As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Always throws FTPLicenseException: no licence key is accepted.</summary>
        Public Sub Connect()
            Throw New FTPLicenseException(String.Format(
                "Licence FTP refusée (propriétaire ""{0}"") : aucune clé de licence n'est acceptée, aucune connexion à {1} n'est tentée.",
                LicenseOwner, ServerAddress))
        End Sub

        Public Sub DownloadFile(localPath As String, remoteFile As String)
            Throw New InvalidOperationException("Pas de connexion FTP.")
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
