Imports System.IO
Imports System.Reflection

''' <summary>
''' Shared set-up for the window's tests: a fresh working folder (for cfg_wc.xml), a camera
''' picture, and frmStart made and shown as the program does it.
''' </summary>
Public MustInherit Class WindowTestBase
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own GUID-named folder, so a cfg_wc.xml saved by one test is
    ''' never read by another.
    ''' </summary>
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "seldatia-test-" + Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Keeps every window that OpenWindow makes, so Dispose can release them all after the test.
    ''' </summary>
    Private ReadOnly Forms As New List(Of Form)

    ''' <summary>
    ''' Runs before each test: it makes the new folder the working directory, where the window reads
    ''' and writes cfg_wc.xml, and gives the camera a plain 320×240 picture.
    ''' </summary>
    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        Dim picture As New Bitmap(320, 240)
        Using g As Graphics = Graphics.FromImage(picture)
            ' UploadTests later expects this colour, (0,200,0), in the part of the uploaded
            ' picture outside the caption band.
            g.Clear(Color.FromArgb(0, 200, 0))
        End Using
        ShowCamera(picture)
    End Sub

    Protected Function OpenWindow() As frmStart
        ' The window is shown rather than only built, so its Load handler runs just as it does in
        ' the program.
        Dim window As New frmStart
        Forms.Add(window)
        window.Show()
        Return window
    End Function

    ''' <summary>
    ''' Invokes a private event handler by name through reflection, passing the window as sender and
    ''' EventArgs.Empty when no arguments are given; any exception the handler throws arrives
    ''' wrapped in TargetInvocationException.
    ''' </summary>
    Protected Shared Sub CallHandler(ByVal window As frmStart, ByVal name As String, Optional ByVal e As EventArgs = Nothing)
        GetType(frmStart).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window, New Object() {window, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>Lets the window manager answer, for at most two seconds.</summary>
    Protected Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        ' Pumps messages every 20 ms until done gives True; after two seconds it returns anyway
        ' and leaves the assertion that follows to fail.
        Dim until As Date = Now.AddSeconds(2)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Protected Shared Function Camera(ByVal window As frmStart) As iCam
        ' myCam is private, so reflection reads it to let tests check whether the camera is
        ' running.
        Return GetType(frmStart).GetField("myCam", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window)
    End Function

    ''' <summary>
    ''' Disposes every window the test opened, so none of them outlives it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each window As Form In Forms
            window.Dispose()
        Next
    End Sub
End Class

Public Class MainWindowTests
    Inherits WindowTestBase

    <Fact>
    Public Sub StartsWithDefaultsTheCameraAndTheStatusLine()
        Dim window As frmStart = OpenWindow()
        ' Only one device is configured, so the source list is expected to hold exactly that
        ' device's name.
        Assert.Equal(New Object() {"Stand-in camera 1"}, window.cbSource.Items.Cast(Of Object).ToArray())
        Assert.Equal("Anonymous", window.txtFtpUser.Text)
        Assert.Equal("100", window.txtIntervalSec.Text)
        Assert.Equal("temp.jpg", window.txtFileName.Text)
        Assert.False(window.chkFTPSave.Checked)
        ' The status timer's tick is invoked directly instead of waiting for it; with uploading
        ' off, both the status line and the tray icon's tooltip are expected to show msg3.
        CallHandler(window, "Timer_show_events_Tick")
        Assert.Equal(GetText("msg3"), window.txtDisplay.Text)
        Assert.Equal(GetText("msg3"), window.NotifyIcon1.Text)
    End Sub

    <Fact>
    Public Sub ListsEveryCameraAndStartsWithNone()
        ' SELDATIA_CAMERA takes a colon-separated list of pictures, one device each, so the
        ' doubled path is expected to list two devices.
        Dim picture As String = Environment.GetEnvironmentVariable("SELDATIA_CAMERA")
        Environment.SetEnvironmentVariable("SELDATIA_CAMERA", picture + ":" + picture)
        Assert.Equal(New Object() {"Stand-in camera 1", "Stand-in camera 2"}, OpenWindow().cbSource.Items.Cast(Of Object).ToArray())
        ' Without the variable no device is listed, yet the window is still expected to load its
        ' default settings.
        Environment.SetEnvironmentVariable("SELDATIA_CAMERA", Nothing)
        Dim window As frmStart = OpenWindow()
        Assert.Empty(window.cbSource.Items)
        Assert.Equal("Anonymous", window.txtFtpUser.Text)
    End Sub

    <Fact>
    Public Sub SavesEveryFieldAndTheNextStartShowsThem()
        Dim window As frmStart = OpenWindow()
        window.txtFtpServer.Text = "127.0.0.1"
        window.txtFtpUser.Text = "someone"
        window.txtFtpPassword.Text = "secret"
        window.txtFTP_Path.Text = "/pictures/"
        window.txtFileName.Text = "cam.jpg"
        window.txtIntervalSec.Text = "7"
        window.chkFTPSave.Checked = True
        window.chkDatumShow.Checked = False
        window.chkTextDole.Checked = False
        window.txtShowText.Text = "Garden"
        window.txtShow.ForeColor = Color.Red
        window.txtShow.BackColor = Color.Blue
        ' FontLabel is private, so reflection sets it; saving is expected to store it as the
        ' caption font.
        GetType(frmStart).GetField("FontLabel", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(window, New Font("DejaVu Sans", 15, FontStyle.Italic))
        ' PerformClick runs the button's Click handler, which is expected to write cfg_wc.xml into
        ' the working folder.
        window.btnSave.PerformClick()
        Assert.True(File.Exists(Path.Combine(Folder, "cfg_wc.xml")))

        Dim again As frmStart = OpenWindow()
        Assert.Equal("127.0.0.1", again.txtFtpServer.Text)
        Assert.Equal("someone", again.txtFtpUser.Text)
        Assert.Equal("secret", again.txtFtpPassword.Text)
        Assert.Equal("/pictures/", again.txtFTP_Path.Text)
        Assert.Equal("cam.jpg", again.txtFileName.Text)
        ' The interval was saved as 7 but is expected back as 15, so loading lifts any interval
        ' under 15 seconds to 15.
        Assert.Equal("15", again.txtIntervalSec.Text)
        Assert.True(again.chkFTPSave.Checked)
        Assert.False(again.chkDatumShow.Checked)
        Assert.False(again.chkTextDole.Checked)
        Assert.Equal("Garden", again.txtShowText.Text)
        ' The colour set on txtShow.ForeColor is expected to come back as the background of
        ' btnTextColor.
        Assert.Equal(Color.Red.ToArgb(), again.btnTextColor.BackColor.ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), again.txtShow.BackColor.ToArgb())
        Assert.Equal(15, again.txtShow.Font.Size)
        Assert.True(again.txtShow.Font.Italic)
    End Sub

    <Fact>
    Public Sub IntervalOf15OrMoreSetsTheTimer()
        Dim window As frmStart = OpenWindow()
        window.txtIntervalSec.Text = "20"
        ' The timer takes milliseconds, seconds times 1000: 20 gives 20000.
        Assert.Equal(20000, window.Timer1.Interval)
        window.txtIntervalSec.Text = "7"
        ' A value under 15 is expected to leave the timer at the last interval it accepted.
        Assert.Equal(20000, window.Timer1.Interval)
    End Sub

    <Fact>
    Public Sub UploadCheckBoxSwitchesTheTimerAndTheCountdown()
        Dim window As frmStart = OpenWindow()
        window.txtFtpServer.Text = "127.0.0.1"
        window.txtIntervalSec.Text = "20"
        window.chkFTPSave.Checked = True
        ' With a server filled in, ticking the upload box is expected to start the capture timer.
        Assert.True(window.Timer1.Enabled)
        CallHandler(window, "Timer_show_events_Tick")
        ' The countdown is expected to show the configured 20 seconds after the waiting message.
        Assert.Equal(GetText("MessageWaitingToCatch") + "20 (sec)", window.txtDisplay.Text)
        window.chkFTPSave.Checked = False
        Assert.False(window.Timer1.Enabled)
        CallHandler(window, "Timer_show_events_Tick")
        Assert.Equal(GetText("msg3"), window.txtDisplay.Text)
    End Sub

    <Fact>
    Public Sub CaptionShowsTheTextWithDateAndTime()
        Dim window As frmStart = OpenWindow()
        window.chkDatumShow.Checked = True
        window.txtShowText.Text = "Garden"
        ' With the date box ticked, the caption is the text, four spaces, the short date, four
        ' spaces and the short time.
        Assert.Equal("Garden    " + Now.ToString("d") + "    " + Now.ToString("t"), window.txtShow.Text)
        window.chkDatumShow.Checked = False
        window.txtShowText.Text = "Yard"
        Assert.Equal("Yard", window.txtShow.Text)
    End Sub

    <Fact>
    Public Sub PreviewAndCameraDialogsConnectTheCameraOnlyWhenNeeded()
        Dim window As frmStart = OpenWindow()
        Dim cam As iCam = Camera(window)
        Assert.False(cam.iRunning)
        ' Neither settings dialog is expected to start the camera while no preview is running.
        window.btnCameraSetting.PerformClick()
        window.btnCameraVideoSetting.PerformClick()
        Assert.False(cam.iRunning)
        Assert.True(window.picOutputImage.Visible)
        Assert.False(window.picOutputVideo.Visible)

        ' Turning preview on is expected to start the camera and swap the still image box for the
        ' video box.
        window.chkPreview.Checked = True
        Assert.True(cam.iRunning)
        Assert.True(window.picOutputVideo.Visible)
        Assert.False(window.picOutputImage.Visible)
        window.btnCameraSetting.PerformClick()
        Assert.True(cam.iRunning)
        Assert.True(window.picOutputVideo.Visible)

        ' Turning preview off is expected to stop the camera and bring the still image box back.
        window.chkPreview.Checked = False
        Assert.False(cam.iRunning)
        Assert.True(window.picOutputImage.Visible)

        ' A config saved with PreviewVideo set is expected to make the next window start the
        ' camera and show the video box as it loads.
        Dim settings As New clsCfg
        settings.LoadDefaultSettings()
        settings.PreviewVideo = True
        settings.Save("cfg_wc.xml")
        Dim again As frmStart = OpenWindow()
        Assert.True(Camera(again).iRunning)
        Assert.True(again.picOutputVideo.Visible)
    End Sub

    <Fact>
    Public Sub MinimizingHidesTheWindowAndTheTrayIconBringsItBack()
        Dim window As frmStart = OpenWindow()
        window.WindowState = FormWindowState.Minimized
        ' The window hides on minimize only once the window manager has answered, so the test
        ' pumps messages until it disappears.
        PumpUntil(Function() Not window.Visible)
        Assert.False(window.Visible)
        ' Simulates a double click on the tray icon: left button, two clicks.
        CallHandler(window, "NotifyIcon1_MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        PumpUntil(Function() window.WindowState = FormWindowState.Normal)
        Assert.True(window.Visible)
        Assert.Equal(FormWindowState.Normal, window.WindowState)
    End Sub

    <Fact>
    Public Sub AboutShowsTheTitleAndVersion()
        Dim window As frmStart = OpenWindow()
        Dim shown As String = Nothing
        ' The test relies on PerformClick not returning while the about box is open; this timer
        ' ticks inside that box's message loop, finds the box, reads its labels and closes it.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms
                                        If TypeOf open Is frmOProgramu Then
                                            Dim about As frmOProgramu = open
                                            ' The timer is stopped before the box is closed, so
                                            ' later ticks do nothing.
                                            closer.Stop()
                                            shown = about.lblTitle.Text + " " + about.lblVersion.Text
                                            about.btnOK.PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        closer.Start()
        window.btnAbout.PerformClick()
        ' Expected: the title, a space, then the version label, which the Load handler builds from
        ' the assembly version.
        Assert.Equal("SeldaTia Version " + GetType(frmStart).Assembly.GetName().Version.ToString(), shown)
    End Sub
End Class
