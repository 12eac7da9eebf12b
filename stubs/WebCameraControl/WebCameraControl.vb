' Stand-in for WebEye.WebCameraControl (assembly WebCameraControl), a webcam capture control. This
' machine has no camera driver: the control lists no device, so the screens report
' "No existe ninguna cámara conectada al ordenador".
Imports System.Drawing

Namespace WebEye

    ''' <summary>A capture device as the control lists it.</summary>
    Public Class VideoCaptureDevice
    End Class

    Public Class WebCameraControl
        Inherits System.Windows.Controls.Control

        ''' <summary>The cameras connected to the computer: none here.</summary>
        Public Function GetVideoCaptureDevices() As IEnumerable(Of VideoCaptureDevice)
            Return New List(Of VideoCaptureDevice)
        End Function

        Public Sub StartCapture(dispositivo As VideoCaptureDevice)
            Throw New InvalidOperationException("No existe ninguna cámara conectada al ordenador")
        End Sub

        ''' <summary>The current frame; there is none while no capture runs.</summary>
        Public Function GetCurrentImage() As Bitmap
            Throw New InvalidOperationException("No se está capturando ninguna imagen")
        End Function

        Public Sub StopCapture()
        End Sub

    End Class

End Namespace
