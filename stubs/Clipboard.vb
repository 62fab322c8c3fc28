' Stand-in for the Windows clipboard as iCam.CatchBitmap reads it: Mono's clipboard can't carry
' pictures. It gives the picture that the webcam stand-in (stubs/webcam.c) last put into the
' stand-in clipboard file in the temp folder.
Imports System.IO

Public Class Clipboard

    Public Shared Function GetDataObject() As IDataObject
        Dim file As String = Path.Combine(Path.GetTempPath(), "seldatia-clipboard.img")
        If Not System.IO.File.Exists(file) Then Return New DataObject
        Using picture As New Bitmap(New MemoryStream(System.IO.File.ReadAllBytes(file)))
            ' A 32-bit copy, so that Graphics.FromImage can draw on it.
            Return New DataObject(New Bitmap(picture))
        End Using
    End Function
End Class
