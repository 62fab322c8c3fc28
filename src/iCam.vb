' Wraps the Windows avicap32 video capture library so a form can show a live webcam preview and
' take single frames as images. A caller sets the driver index through VyberKameru, calls initCam
' with a parent window handle to create the capture child window, and then calls setCam to connect
' the driver and start the preview. resetCam and setFrameRate disconnect and reconnect using the
' stored settings. Every method shares the capture window handle in hHwnd and the iRunning flag,
' and sends its messages to hHwnd through SendMessage or SendMessageAddress. CatchBitmap brings
' frames into .NET code by way of the clipboard.
Option Explicit On 

Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Drawing.Bitmap


Public Class iCam

    ''' <summary>
    ''' These window styles are combined in initCam so that the capture window is created as a
    ''' visible child drawn inside the parent window.
    ''' </summary>
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_VISIBLE As Integer = &H10000000
    Private Const SWP_NOMOVE As Short = &H2S
    Private Const SWP_NOZORDER As Short = &H4S
    Private Const WM_USER As Short = &H400S
    ''' <summary>
    ''' Each avicap message number is an offset from WM_USER; for example, driver connect is
    ''' &amp;H400 + 10 = 1034.
    ''' </summary>
    Private Const WM_CAP_DRIVER_CONNECT As Integer = WM_USER + 10
    Private Const WM_CAP_DRIVER_DISCONNECT As Integer = WM_USER + 11
    Private Const WM_CAP_SET_VIDEOFORMAT As Integer = WM_USER + 45
    Private Const WM_CAP_SET_PREVIEW As Integer = WM_USER + 50
    Private Const WM_CAP_SET_PREVIEWRATE As Integer = WM_USER + 52
    Private Const WM_CAP_GET_FRAME As Long = WM_USER + 60
    Private Const WM_CAP_GRAB_FRAME As Long = WM_USER + 60
    Private Const WM_CAP_COPY As Long = WM_USER + 30
    Private Const WM_CAP_START As Long = WM_USER
    Private Const WM_CAP_STOP As Long = WM_USER + 68
    Private Const WM_CAP_SEQUENCE As Long = WM_USER + 62
    Private Const WM_CAP_SET_SEQUENCE_SETUP As Long = WM_USER + 64
    Private Const WM_CAP_FILE_SET_CAPTURE_FILEA As Long = WM_USER + 20
    Private Const WM_CAP_SET_CALLBACK_ERROR As Long = WM_USER + 2
    Private Const WM_CAP_SET_CALLBACK_STATUS As Long = WM_USER + 3
    Private Const WM_CAP_SET_CALLBACK_YIELD As Long = WM_USER + 4
    Private Const WM_CAP_SET_CALLBACK_FRAME As Long = WM_USER + 5
    Private Const WM_CAP_SET_CALLBACK_VIDEOSTREAM As Long = WM_USER + 6
    Private Const WM_CAP_SET_CALLBACK_WAVESTREAM As Long = WM_USER + 7
    Private Const WM_CAP_SET_CALLBACK_CAPCONTROL As Long = WM_USER + 85
    Private Const WM_CAP_DRIVER_GET_CAPS As Long = WM_USER + 14
    Private Const WM_CAP_SET_OVERLAY As Long = (WM_USER + 51)
    Private Const WM_CAP_DLG_VIDEOFORMAT As Long = WM_USER + 41
    Private Const WM_CAP_DLG_VIDEOSOURCE As Long = WM_USER + 42
    Private Const WM_CAP_DLG_VIDEODISPLAY As Long = WM_USER + 43
    Private Const WM_CAP_GET_CAPSTREAMPTR As Long = WM_USER + 1
    Private Const WM_CAP_GET_STATUS As Long = (WM_USER + 54)

    ''' <summary>
    ''' This is the capture driver index, set through VyberKameru and defaulting to 0. It is used
    ''' both as the capture window's name in initCam and as the driver to connect in setCam, so it
    ''' must be set before both calls.
    ''' </summary>
    Private iDevice As Integer
    ''' <summary>
    ''' This is the capture window handle returned by capCreateCaptureWindowA. It stays 0 until
    ''' initCam runs, and every SendMessage call targets it.
    ''' </summary>
    Private hHwnd As Integer
    Private lwndC As Integer
    Public iRunning As Boolean

    ''' <summary>
    ''' The value is sent as the preview rate in milliseconds between frames, not as frames per
    ''' second, so the default 15 means 15 ms.
    ''' </summary>
    Private CamFrameRate As Integer = 15
    ''' <summary>
    ''' The preview window is given this size only when initCam creates it, so changing it later
    ''' does not resize an existing window.
    ''' </summary>
    Private OutputHeight As Integer = 240
    Private OutputWidth As Integer = 320

    ''' <summary>
    ''' Nothing happens unless the camera is running. DoEvents lets pending window messages from the
    ''' disconnect be processed before setCam reconnects the same driver with the current
    ''' CamFrameRate.
    ''' </summary>
    Public Sub resetCam()
        If iRunning Then
            Me.closeCam()
            Application.DoEvents()
            If Not Me.setCam Then MessageBox.Show("Errror Setting/Re-Setting Camera")
        End If
    End Sub

    ''' <summary>
    ''' The window name is Str(iDevice), which adds a leading space for non-negative numbers, so
    ''' device 0 gives " 0". The window is placed at 0,0 in parentH at OutputWidth by OutputHeight.
    ''' This call must come before setCam, because setCam sends its messages to the handle created
    ''' here.
    ''' </summary>
    Public Sub initCam(ByVal parentH As Integer)
        'inicializácia webovej kamery
        If Not iRunning Then
            hHwnd = capCreateCaptureWindowA(Str(iDevice), WS_VISIBLE Or WS_CHILD, 0, 0, OutputWidth, OutputHeight, parentH, 0)
        Else
            System.Windows.Forms.MessageBox.Show("Camera Is Already Running")
        End If
    End Sub

    ''' <summary>
    ''' Converts a rate in frames per second into milliseconds per frame. For example, 15 becomes
    ''' 1000 / 15 = 66.67, which is stored as 67. A rate of 0 gives Infinity, and storing that in
    ''' the Integer throws OverflowException. If the camera is stopped, the value is only kept until
    ''' the next setCam.
    ''' </summary>
    Public Sub setFrameRate(ByVal iRate As Long)
        CamFrameRate = 1000 / iRate
        resetCam()
    End Sub

    ''' <summary>
    ''' The driver connect message returns 1 on success. Only then are the preview rate and live
    ''' preview set and iRunning raised; on any failure iRunning is cleared so the other methods
    ''' treat the camera as stopped.
    ''' </summary>
    Public Function setCam() As Boolean
        'Pripojí kameru k vytvorenému okienku predtým
        If SendMessage(hHwnd, WM_CAP_DRIVER_CONNECT, iDevice, 0) = 1 Then
            'Otvoriť videostream
            SendMessage(hHwnd, WM_CAP_SET_PREVIEWRATE, CamFrameRate, 0)
            SendMessage(hHwnd, WM_CAP_SET_PREVIEW, 1, 0)
            SendMessage(hHwnd, WM_CAP_GET_CAPSTREAMPTR, 1, 0)
            iRunning = True
            Return True
        Else
            iRunning = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' When the camera is not running, no message is sent and the function returns False. Otherwise
    ''' the disconnect result is converted to Boolean, where any nonzero value means True.
    ''' </summary>
    Public Function closeCam() As Boolean
        'Odpojí kameru
        If iRunning Then
            closeCam = SendMessage(hHwnd, WM_CAP_DRIVER_DISCONNECT, 0, 0)
            iRunning = False
        End If
    End Function

    ''' <summary>
    ''' Turns the stored milliseconds back into frames per second. For example, 67 ms gives 1000 /
    ''' 67 = 14.93, which rounds to 15.
    ''' </summary>
    Public Function FPS() As Integer
        Return 1000 / CamFrameRate
    End Function

    'Get video device name
    Public Function getVideoName(ByVal i As Short) As String
        ' These 100-character padded buffers receive the driver description and version text. Trim
        ' then strips the padding that the driver did not overwrite.
        Dim DriverName As String = Space(100)
        Dim DriverVersion As String = Space(100)
        ' When no driver exists at index i the call returns False and the function returns
        ' Nothing, so a caller can count upward from 0 until it gets Nothing to list devices.
        If capGetDriverDescriptionA(i, DriverName, 100, DriverVersion, 100) Then
            Return DriverName.Trim
        Else
            Return Nothing
        End If
    End Function

    Public Property VyberKameru() As Integer
        Get
            Return iDevice
        End Get

        Set(ByVal Value As Integer)
            iDevice = Value
        End Set
    End Property

    ''' <summary>
    ''' When Grab is True a new frame is captured first; otherwise the frame already held by the
    ''' capture window is copied. The copy replaces the system clipboard contents. If no bitmap ends
    ''' up there, the function returns Nothing.
    ''' </summary>
    Public Function CatchBitmap(ByVal Grab As Boolean) As Image
        'funkcia chytí Snimoku z kamerky a ulož handle do hClipBord-u

        If Grab Then
            ' načítanie snímku
            SendMessage(hHwnd, WM_CAP_GET_FRAME, 0, Str(0))
        End If
        'kopírovanie do Clips
        SendMessage(hHwnd, WM_CAP_COPY, 0, Str(0))
        ' ziskanie Clips
        Dim oClipBoard As IDataObject = Clipboard.GetDataObject()

        'získanie obrázku z Clipboard-u
        If oClipBoard.GetDataPresent(GetType(Bitmap)) Then
            'overenie či v   Clipboard-u je bitmapa
            Return CType(oClipBoard.GetData(GetType(Bitmap)), Image)
        End If
    End Function

    ''' <summary>
    ''' The video format dialog needs a connected driver, so the camera is started first if needed.
    ''' The dialog message is still sent when setCam fails and only a message box is shown.
    ''' </summary>
    Public Function CameraSetting() As Boolean
        If Not iRunning Then
            'na zavolanie systémového dialógu do programu musí kamera byť aktívna
            If Not Me.setCam Then MessageBox.Show("Error setting Up Camera")
        End If

        SendMessage(hHwnd, WM_CAP_DLG_VIDEOFORMAT, 1, 0)
    End Function

    ''' <summary>
    ''' This sends the same video format dialog message as CameraSetting, with the same start-up
    ''' step.
    ''' </summary>
    Public Function CameraSettingVideoFormat() As Boolean
        'dôležité s kamerou to nefunguje
        If Not iRunning Then
            'na zavolanie systémového dialógu do programu musí kamera byť aktívna
            If Not Me.setCam Then MessageBox.Show("Error setting Up Camera")
        End If
        SendMessage(hHwnd, WM_CAP_DLG_VIDEOFORMAT, 1, 0)
    End Function

    Public ReadOnly Property Runinng() As Boolean
        Get
            Return iRunning
        End Get
    End Property
    ''' <summary>
    ''' wParam is declared Short, so every value passed, such as CamFrameRate, must fit in -32768 to
    ''' 32767 or the conversion throws OverflowException.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
             (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Short, ByVal lParam As String) As Integer
    ''' <summary>
    ''' For messages whose lParam is an address: a structure to fill in, or a callback.
    ''' </summary>
    Private Declare Function SendMessageAddress Lib "user32" Alias "SendMessageA" _
             (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Short, ByVal lParam As IntPtr) As Integer
    Private Declare Function capCreateCaptureWindowA Lib "avicap32.dll" _
            (ByVal lpszWindowName As String, ByVal dwStyle As Integer, _
             ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, _
             ByVal nHeight As Short, ByVal hWndParent As Integer, ByVal nID As Integer) As Integer
    Private Declare Function capGetDriverDescriptionA Lib "avicap32.dll" _
            (ByVal wDriver As Short, ByVal lpszName As String, _
             ByVal cbName As Integer, ByVal lpszVer As String, _
             ByVal cbVer As Integer) As Boolean
    Private Declare Function BitBlt Lib "GDI32.DLL" ( _
            ByVal hdcDest As System.IntPtr, ByVal nXDest As Integer, _
            ByVal nYDest As Integer, ByVal nWidth As Integer, _
            ByVal nHeight As Integer, ByVal hdcSrc As System.IntPtr, _
            ByVal nXSrc As Integer, ByVal nYSrc As Integer, _
            ByVal dwRop As Integer) As Boolean

    ''' <summary>
    ''' s is the address of a buffer that the driver fills with a CAPDRIVERCAPS structure, and wSize
    ''' is that buffer's size in bytes. The message always goes to hHwnd.
    ''' </summary>
    Public Function capDriverGetCaps(ByVal lwnd As Long, ByVal s As Long, ByVal wSize As Integer) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_DRIVER_GET_CAPS, wSize, New IntPtr(s))
    End Function

    ''' <summary>
    ''' This fills a CAPSTATUS buffer at address s, of wSize bytes, with the capture window's
    ''' current state, in the same way as capDriverGetCaps.
    ''' </summary>
    Public Function capGetStatus(ByVal lwnd As Long, ByVal s As Long, ByVal wSize As Integer) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_GET_STATUS, wSize, New IntPtr(s))
    End Function

    Public Function capDlgVideoFormat(ByVal lwnd As Long) As Boolean
        Return SendMessage(hHwnd, WM_CAP_DLG_VIDEOFORMAT, 0, 0)
    End Function

    Public Function capDlgVideoSource(ByVal lwnd As Long) As Boolean
        Return SendMessage(hHwnd, WM_CAP_DLG_VIDEOSOURCE, 0, 0)
    End Function

    Public Function capDlgVideoDisplay(ByVal lwnd As Long) As Boolean
        Return SendMessage(hHwnd, WM_CAP_DLG_VIDEODISPLAY, 0, 0)
    End Function

    ''' <summary>
    ''' The Boolean becomes Short on the way to wParam, so True is sent as -1 and False as 0; any
    ''' nonzero value turns preview on.
    ''' </summary>
    Public Function capPreview(ByVal lwnd As Long, ByVal f As Boolean) As Boolean
        Return SendMessage(hHwnd, WM_CAP_SET_PREVIEW, f, 0)
    End Function

    ''' <summary>
    ''' wMS is the number of milliseconds between preview frames, the same unit setCam uses for
    ''' CamFrameRate.
    ''' </summary>
    Public Function capPreviewRate(ByVal lwnd As Long, ByVal wMS As Integer) As Boolean
        Return SendMessage(hHwnd, WM_CAP_SET_PREVIEWRATE, wMS, 0)
    End Function

    ''' <summary>
    ''' lpProc is the address of a callback function for avicap to call. Passing 0 removes the
    ''' callback, and each of the following setters works the same way for its own event.
    ''' </summary>
    Public Function capSetCallbackOnError(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_ERROR, 0, New IntPtr(lpProc))
    End Function

    Public Function capSetCallbackOnStatus(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_STATUS, 0, New IntPtr(lpProc))
    End Function

    Public Function capSetCallbackOnYield(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_YIELD, 0, New IntPtr(lpProc))
    End Function

    Public Function capSetCallbackOnFrame(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_FRAME, 0, New IntPtr(lpProc))
    End Function

    Public Function capSetCallbackOnVideoStream(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_VIDEOSTREAM, 0, New IntPtr(lpProc))
    End Function

    Public Function capSetCallbackOnWaveStream(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_WAVESTREAM, 0, New IntPtr(lpProc))
    End Function

    Public Function capSetCallbackOnCapControl(ByVal lwnd As Long, ByVal lpProc As Long) As Boolean
        Return SendMessageAddress(hHwnd, WM_CAP_SET_CALLBACK_CAPCONTROL, 0, New IntPtr(lpProc))
    End Function

    ' Current state of the capture window
    Structure CAPSTATUS
        Dim uiImageWidth As Long                    ' Width of the image
        Dim uiImageHeight As Long                   ' Height of the image
        Dim fLiveWindow As Long                     ' Now Previewing video?
        Dim fOverlayWindow As Long                  ' Now Overlaying video?
        Dim fScale As Long                          ' Scale image to client?
        Dim ptScroll As POINTAPI                    ' Scroll position
        Dim fUsingDefaultPalette As Long            ' Using default driver palette?
        Dim fAudioHardware As Long                  ' Audio hardware present?
        Dim fCapFileExists As Long                  ' Does capture file exist?
        Dim dwCurrentVideoFrame As Long             ' # of video frames cap'td
        Dim dwCurrentVideoFramesDropped As Long     ' # of video frames dropped
        Dim dwCurrentWaveSamples As Long            ' # of wave samples cap'td
        Dim dwCurrentTimeElapsedMS As Long          ' Elapsed capture duration
        Dim hPalCurrent As Long                     ' Current palette in use
        Dim fCapturingNow As Long                   ' Capture in progress?
        Dim dwReturn As Long                        ' Error value after any op
        Dim wNumVideoAllocated As Long              ' Actual # video buffers
        Dim wNumAudioAllocated As Long              ' Actual # audio buffers
    End Structure

    'Structure returned when a capture driver is connected to a given avicap window.
    'Call capDriverGetCaps to fill this structure in with examples.
    Structure CAPDRIVERCAPS
        Dim wDeviceIndex As Long ' Driver index in system.ini
        Dim fHasOverlay As Long ' Device can use overlay mixer ?
        Dim fHasDlgVideoSource As Long ' Driver has video source dlg ?
        Dim fHasDlgVideoFormat As Long ' Driver has video format dlg ?
        Dim fHasDlgVideoDisplay As Long ' Driver has video display dlg ?
        Dim fCaptureInitialized As Long ' Driver has phys cap buf alloc ?
        Dim fDriverSuppliesPalettes As Long ' Driver makes palettes ?
        Dim hVideoIn As Long ' Driver's input (capture) window
        Dim hVideoOut As Long ' Driver's output  (overlay) win
        Dim hVideoExtIn As Long ' Driver's input ext window
        Dim hVideoExtOut As Long ' Driver's output ext window
    End Structure


    ''' <summary>
    ''' This point type is only used for the ptScroll field of CAPSTATUS.
    ''' </summary>
    Structure POINTAPI
        Dim x As Long
        Dim y As Long
    End Structure

    ''' <summary>
    ''' Returns 0 until initCam has created the capture window, or if that creation failed.
    ''' </summary>
    Public ReadOnly Property HWND() As Long
        Get
            Return hHwnd
        End Get
    End Property

End Class
