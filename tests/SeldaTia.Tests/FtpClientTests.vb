Imports System.IO

''' <summary>
''' cFTP's calls against the FTP server of ftp/start.sh (user and password seldatia).
''' </summary>
Public Class FtpClientTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so these lists start empty every time and collect
    ''' the error codes and server messages of every client made through Connect.
    ''' </summary>
    Private ReadOnly Errors As New List(Of Integer)
    Private ReadOnly Calls As New List(Of String)

    ''' <summary>
    ''' The handlers are attached before IdVerify, so a rejected login is already recorded in
    ''' Errors.
    ''' </summary>
    Private Function Connect(Optional ByVal password As String = "seldatia") As cFTP
        Dim client As New cFTP("127.0.0.1", 21)
        AddHandler client.ErrorOccured, Sub(code, message) Errors.Add(code)
        AddHandler client.ServerCalled, Sub(message) Calls.Add(message)
        client.IdVerify("seldatia", password)
        Return client
    End Function

    ''' <summary>
    ''' A GUID-based remote name keeps uploads from separate tests and runs from colliding on the
    ''' shared server, and the local temp file is deleted once FtpPutFile returns.
    ''' </summary>
    Private Function Upload(ByVal client As cFTP, ByVal bytes As Byte()) As String
        Dim name As String = Guid.NewGuid().ToString("N") + ".bin"
        Dim local As String = Path.GetTempFileName()
        File.WriteAllBytes(local, bytes)
        client.FtpPutFile(local, name, bytes.Length)
        File.Delete(local)
        Return name
    End Function

    <Fact>
    Public Sub UploadAndDownloadGiveBackTheSameBytes()
        Dim client As cFTP = Connect()
        ' Dim bytes(50000) gives 50001 bytes, and seed 7 makes their content the same on every
        ' run.
        Dim bytes(50000) As Byte
        Call New Random(7).NextBytes(bytes)
        Dim name As String = Upload(client, bytes)
        Dim local As String = Path.Combine(Path.GetTempPath(), name)
        File.WriteAllBytes(local, New Byte(60000) {})
        ' Over a longer file and with a size larger than the upload: the file is replaced, and the
        ' download ends when the server closes the data channel.
        Dim download As New Threading.Thread(Sub() client.FtpGetFile(name, local, bytes.Length + 100)) With {.IsBackground = True}
        download.Start()
        ' The download runs on a background thread and the test waits at most ten seconds for it,
        ' so a download that never ends fails the test instead of hanging it.
        Assert.True(download.Join(10000))
        client.Close()
        Assert.Equal(bytes, File.ReadAllBytes(local))
        File.Delete(local)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub DirListAndFileDetListTheUploadedFile()
        Dim client As cFTP = Connect()
        Dim name As String = Upload(client, New Byte() {1, 2, 3})
        Assert.Contains(name, client.DirList())
        Assert.Contains(name, client.FileDet(name))
        client.Close()
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub FolderOpCreatesAndRemovesAFolder()
        Dim client As cFTP = Connect()
        Dim name As String = Guid.NewGuid().ToString("N")
        Assert.True(client.FolderOp(name))
        Assert.Contains(name, client.DirList())
        Assert.True(client.FolderOp(name, False))
        ' The folder is already gone, so a second removal is expected to report False.
        Assert.False(client.FolderOp(name, False))
        client.Close()
    End Sub

    <Fact>
    Public Sub RenameFileAndDeleteFile()
        Dim client As cFTP = Connect()
        Dim name As String = Upload(client, New Byte() {1})
        Assert.True(client.RenameFile(name, name + ".old"))
        ' The original name no longer exists after the first rename, so renaming it again must
        ' fail.
        Assert.False(client.RenameFile(name, name + ".new"))
        Assert.True(client.DeleteFile(name + ".old"))
        Assert.False(client.DeleteFile(name + ".old"))
        client.Close()
    End Sub

    <Fact>
    Public Sub FtpCommandReturnsTheServerReply()
        Dim client As cFTP = Connect()
        ' A PWD reply starts with code 257 followed by the quoted current directory, which is the
        ' root right after login.
        Assert.StartsWith("257 ""/""", client.FtpCommand("PWD"))
        client.Close()
        Assert.False(client.Connected)
        ' Once the connection is closed, FtpCommand is expected to give Nothing instead of a
        ' reply.
        Assert.Null(client.FtpCommand("PWD"))
    End Sub

    <Fact>
    Public Sub RejectsLineBreaksAWrongPasswordAndABadPort()
        Dim client As cFTP = Connect()
        ' Calls is cleared here, so the check below sees only what these two rejected commands
        ' sent to the server, which must be nothing.
        Calls.Clear()
        Assert.Null(client.FtpCommand("NOOP" + vbCrLf + "DELE x"))
        client.FtpPutFile("unused", "a" + vbLf + "DELE x", 0)
        Assert.Empty(Calls)
        ' The order of the codes matters: first the command's FTPCommandFailed, then the upload's
        ' FTPPutFileFailed.
        Assert.Equal(New Integer() {cFTP.EC.FTPCommandFailed, cFTP.EC.FTPPutFileFailed}, Errors)
        client.Close()

        Errors.Clear()
        Assert.False(Connect("wrong").Connected)
        Assert.Equal(New Integer() {cFTP.EC.ServerRejectedPass}, Errors)

        ' 70000 is above 65535, the largest TCP port, so the client must not end up connected.
        Assert.False(New cFTP("127.0.0.1", 70000).Connected)
    End Sub
End Class
