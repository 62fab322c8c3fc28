Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared set-up: the camera stand-in sees a picture file that the test makes.
''' </summary>
Module TestCamera
    ''' <summary>
    ''' Saves the picture as PNG to a fixed temp path and points SELDATIA_CAMERA at it, so any
    ''' camera opened afterwards reports that picture; the path and the variable are shared by the
    ''' whole process, which is why the assembly attribute above stops tests from running side by
    ''' side.
    ''' </summary>
    Sub ShowCamera(ByVal picture As Bitmap)
        Dim file As String = Path.Combine(Path.GetTempPath(), "seldatia-test-camera.png")
        picture.Save(file, System.Drawing.Imaging.ImageFormat.Png)
        Environment.SetEnvironmentVariable("SELDATIA_CAMERA", file)
    End Sub
End Module

Public Class CameraTests

    <Fact>
    Public Sub ListsConnectsCapturesAndSetsTheFrameRate()
        ' The two corner pixels get different colours, so the comparisons below catch a frame that
        ' comes back flipped or shifted.
        Dim picture As New Bitmap(320, 240)
        picture.SetPixel(0, 0, Color.FromArgb(255, 10, 20, 30))
        picture.SetPixel(319, 239, Color.FromArgb(255, 200, 100, 50))
        ShowCamera(picture)
        Dim cam As New iCam

        Assert.Equal("Stand-in camera 1", cam.getVideoName(0))
        ' Only one device is configured, so index 1 is expected to give Nothing rather than throw.
        Assert.Null(cam.getVideoName(1))

        cam.initCam(0)
        Assert.True(cam.setCam())
        Assert.True(cam.iRunning)
        Dim frame As Bitmap = cam.CatchBitmap(True)
        Assert.Equal(picture.Size, frame.Size)
        Assert.Equal(picture.GetPixel(0, 0), frame.GetPixel(0, 0))
        Assert.Equal(picture.GetPixel(319, 239), frame.GetPixel(319, 239))

        cam.closeCam()
        Assert.False(cam.iRunning)
        ' The frame rate is set after closeCam, so FPS is expected to keep the value while no
        ' camera runs.
        cam.setFrameRate(15)
        Assert.Equal(15, cam.FPS())
    End Sub
End Class
