' Stand-in for DirectShowLib's device list: these machines have no webcam, so each picture
' (*.jpg, *.png) in cameras/ of the working folder, in name order, is one video input device
' named after its file.
Namespace DirectShowLib

    Public Class FilterCategory
        Public Shared ReadOnly VideoInputDevice As New Guid("860BB310-5D01-11D0-BD3B-00A0C911CE86")
    End Class

    Public Class DsDevice
        Public Property Name As String
        Friend Property Path As String

        Public Shared Function GetDevicesOfCat(category As Guid) As DsDevice()
            If Not Directory.Exists("cameras") Then Return New DsDevice() {}
            Return Directory.GetFiles("cameras").
                Where(Function(f) {".jpg", ".png"}.Contains(IO.Path.GetExtension(f).ToLowerInvariant())).
                OrderBy(Function(f) f, StringComparer.Ordinal).
                Select(Function(f) New DsDevice With {.Name = IO.Path.GetFileNameWithoutExtension(f), .Path = f}).ToArray()
        End Function
    End Class

End Namespace
