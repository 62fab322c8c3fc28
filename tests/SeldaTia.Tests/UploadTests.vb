Imports System.IO
Imports System.Net

''' <summary>
''' The timed capture and upload, through frmStart, against the FTP server of ftp/start.sh.
''' </summary>
Public Class UploadTests
    Inherits WindowTestBase

    ''' <summary>
    ''' Fetches the file with WebClient rather than cFTP, so the upload is checked by a second
    ''' client; a file that is not on the server raises WebException.
    ''' </summary>
    Private Shared Function Download(ByVal name As String) As Byte()
        Using client As New WebClient
            client.Credentials = New NetworkCredential("seldatia", "seldatia")
            Return client.DownloadData("ftp://127.0.0.1/" + name)
        End Using
    End Function

    ''' <summary>
    ''' Fills every FTP field for the local server and sets a blue caption background, ticking the
    ''' upload box last so that the timer starts with complete settings.
    ''' </summary>
    Private Function ReadyToUpload(ByVal name As String) As frmStart
        Dim window As frmStart = OpenWindow()
        window.txtFtpServer.Text = "127.0.0.1"
        window.txtFtpUser.Text = "seldatia"
        window.txtFtpPassword.Text = "seldatia"
        window.txtFTP_Path.Text = "/"
        window.txtFileName.Text = name
        window.btnTextColorBack.BackColor = Color.Blue
        window.chkFTPSave.Checked = True
        Return window
    End Function

    Private Shared Sub AssertNear(ByVal expected As Color, ByVal actual As Color)
        ' Colours count as equal when the summed R, G and B differences stay under 60, which
        ' allows for JPEG loss; for example, (0,0,255) against (10,5,240) sums to 30.
        Assert.True(Math.Abs(CInt(expected.R) - actual.R) + Math.Abs(CInt(expected.G) - actual.G) + Math.Abs(CInt(expected.B) - actual.B) < 60, expected.ToString() + " <> " + actual.ToString())
    End Sub

    <Theory>
    <InlineData(False, "")>
    <InlineData(True, "pictures")>
    Public Sub TickUploadsTheStampedPicture(ByVal textAtBottom As Boolean, ByVal folder As String)
        Dim name As String = Guid.NewGuid().ToString("N") + ".jpg"
        Dim window As frmStart = ReadyToUpload(name)
        window.chkTextDole.Checked = textAtBottom
        window.txtFTP_Path.Text = folder
        Dim server As New cFTP("127.0.0.1", 21)
        server.IdVerify("seldatia", "seldatia")
        ' The folder is made first through cFTP; its result is ignored because the folder may
        ' already exist from an earlier run.
        server.FolderOp("/pictures")
        server.Close()
        ' Records the temp files that exist before the tick, so the check after it finds any .tmp
        ' file the upload left behind.
        Dim tempFiles As String() = Directory.GetFiles(Path.GetTempPath(), "*.tmp")

        CallHandler(window, "Timer1_Tick")

        Assert.Empty(Directory.GetFiles(Path.GetTempPath(), "*.tmp").Except(tempFiles))
        Dim picture As New Bitmap(New MemoryStream(Download(If(folder = "", "", folder + "/") + name)))
        Assert.Equal(New Size(320, 240), picture.Size)
        ' Picks rows just inside and just outside the caption band; if txtShow were 20 pixels high
        ' with text at the bottom, the band row would be 240-20+2=222 and the picture row
        ' 240-20-3=217.
        Dim bandRow As Integer = If(textAtBottom, 240 - window.txtShow.Height + 2, window.txtShow.Height - 3)
        Dim pictureRow As Integer = If(textAtBottom, 240 - window.txtShow.Height - 3, window.txtShow.Height + 2)
        AssertNear(Color.Blue, picture.GetPixel(2, bandRow))
        AssertNear(Color.FromArgb(0, 200, 0), picture.GetPixel(2, pictureRow))
        ' A tick that succeeds is expected to leave the capture timer running.
        Assert.True(window.Timer1.Enabled)
    End Sub

    <Fact>
    Public Sub TickThatFailsLeavesTheWindowReady()
        Dim window As frmStart = ReadyToUpload("unused.jpg")
        window.chkPreview.Checked = True
        ' Points the camera at a file that does not exist and deletes the clipboard image, so
        ' capture finds no picture and the tick throws.
        Environment.SetEnvironmentVariable("SELDATIA_CAMERA", Path.Combine(Folder, "missing.png"))
        File.Delete(Path.Combine(Path.GetTempPath(), "seldatia-clipboard.img"))
        Assert.Throws(Of Reflection.TargetInvocationException)(Sub() CallHandler(window, "Timer1_Tick"))
        ' Even after the exception, the window and both timers must stay enabled, so the next tick
        ' can try again.
        Assert.True(window.Enabled)
        Assert.True(window.Timer1.Enabled)
        Assert.True(window.Timer_show_events.Enabled)
    End Sub

    <Fact>
    Public Sub TickWithoutAServerUploadsNothing()
        Dim name As String = Guid.NewGuid().ToString("N") + ".jpg"
        Dim window As frmStart = ReadyToUpload(name)
        ' With the server field cleared, the tick is expected to upload nothing, so the download
        ' must fail.
        window.txtFtpServer.Text = ""
        CallHandler(window, "Timer1_Tick")
        Assert.Throws(Of WebException)(Function() Download(name))
    End Sub
End Class
