' Stand-in for EnterpriseDT.Net.Ftp.FTPConnection (edtFTPnet, not served by any registry):
' only the members that CaisseExport calls, handing the work on to FluentFTP.
Imports FluentFTP

''' <summary>
''' Hands connection settings, existence checks, deletes and uploads to a FluentFTP client that
''' Connect creates, so Connect must come first; a failed upload throws IOException.
''' </summary>
Public Class FTPConnection
    Implements IDisposable

    Private _client As FtpClient

    Public Property ServerAddress As String
    Public Property ServerPort As Integer = 21
    Public Property UserName As String
    Public Property Password As String
    ''' <summary>In milliseconds.</summary>
    Public Property Timeout As Integer

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return _client IsNot Nothing AndAlso _client.IsConnected
        End Get
    End Property

    Public Sub Connect()
        _client = New FtpClient(ServerAddress, UserName, Password, ServerPort)
        If Timeout > 0 Then
            _client.Config.ConnectTimeout = Timeout
            _client.Config.ReadTimeout = Timeout
            _client.Config.DataConnectionConnectTimeout = Timeout
            _client.Config.DataConnectionReadTimeout = Timeout
        End If
        _client.Connect()
    End Sub

    Public Function Exists(ByVal remoteFile As String) As Boolean
        Return _client.FileExists(remoteFile)
    End Function

    Public Sub DeleteFile(ByVal remoteFile As String)
        _client.DeleteFile(remoteFile)
    End Sub

    Public Sub UploadFile(ByVal localPath As String, ByVal remoteFile As String)
        If _client.UploadFile(localPath, remoteFile) = FtpStatus.Failed Then
            Throw New IO.IOException("Upload failed: " & remoteFile)
        End If
    End Sub

    Public Sub Close()
        _client.Disconnect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _client IsNot Nothing Then _client.Dispose()
    End Sub
End Class
