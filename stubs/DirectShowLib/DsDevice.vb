' Stand-in for DirectShowLib's DsDevice and FilterCategory: lists video sources on Linux.
' The list (shared with the Emgu.CV stand-in, whose VideoCapture(index) opens entry index):
' the source in VIDEOKIFU_CAMERA if set, then each /dev/video* in ordinal order.
Imports System.IO

Namespace DirectShowLib

    Public NotInheritable Class FilterCategory
        Public Shared ReadOnly VideoInputDevice As New Guid("860BB310-5D01-11d0-BD3B-00A0C911CE86")
    End Class

    Public Class DsDevice

        Public ReadOnly Property Name As String

        Private Sub New(n As String)
            Name = n
        End Sub

        Public Shared Function GetDevicesOfCat(cat As Guid) As DsDevice()
            Dim l As New List(Of DsDevice)
            If cat <> FilterCategory.VideoInputDevice Then Return l.ToArray()
            Dim s = Environment.GetEnvironmentVariable("VIDEOKIFU_CAMERA")
            If Not String.IsNullOrEmpty(s) Then l.Add(New DsDevice("Stand-in camera (" & Path.GetFileName(s) & ")"))
            Dim v = Directory.GetFiles("/dev", "video*")
            Array.Sort(v, StringComparer.Ordinal)
            For Each f In v
                Dim n = "/sys/class/video4linux/" & Path.GetFileName(f) & "/name"
                l.Add(New DsDevice(If(File.Exists(n), File.ReadAllText(n).Trim(), f)))
            Next
            Return l.ToArray()
        End Function

    End Class

End Namespace
