' Stand-in for Emgu CV's capture and face detection. A capture opens one of the pictures that
' DirectShowLib lists and hands out a fresh copy of it as each frame, at the frame size last set;
' detection hands on to OpenCvSharp's CascadeClassifier.
Namespace Emgu.CV

    Namespace CvEnum
        Public Enum CAP_PROP
            CV_CAP_PROP_FRAME_WIDTH = 3
            CV_CAP_PROP_FRAME_HEIGHT = 4
        End Enum
    End Namespace

    Public Class Capture
        Implements IDisposable

        Private picture As Bitmap

        ''' <summary>No device: its frame width is 0.</summary>
        Public Sub New()
        End Sub

        ''' <summary>Reads the device's picture once, without keeping its file open.</summary>
        Public Sub New(index As Integer)
            Dim devices = DirectShowLib.DsDevice.GetDevicesOfCat(DirectShowLib.FilterCategory.VideoInputDevice)
            If index < 0 OrElse index >= devices.Length Then Return
            Using file As New Bitmap(devices(index).Path)
                picture = New Bitmap(file)
            End Using
        End Sub

        Public Function GetCaptureProperty(prop As CvEnum.CAP_PROP) As Double
            If picture Is Nothing Then Return 0
            Return If(prop = CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_WIDTH, picture.Width, picture.Height)
        End Function

        ''' <summary>A new frame width or height: the picture is scaled to it.</summary>
        Public Function SetCaptureProperty(prop As CvEnum.CAP_PROP, value As Double) As Boolean
            If picture Is Nothing Then Return False
            Dim size As New Size(picture.Width, picture.Height)
            If prop = CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_WIDTH Then size.Width = CInt(value) Else size.Height = CInt(value)
            Dim old As Bitmap = picture
            picture = New Bitmap(old, size)
            old.Dispose()
            Return True
        End Function

        Public Function QueryFrame() As Mat
            If picture Is Nothing Then Return Nothing
            Return New Mat(New Bitmap(picture))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            picture?.Dispose()
        End Sub
    End Class

    Public Class HaarCascade
        Implements IDisposable

        Friend ReadOnly Classifier As OpenCvSharp.CascadeClassifier

        Public Sub New(fileName As String)
            If Not File.Exists(fileName) Then Throw New FileNotFoundException("No cascade", fileName)
            Classifier = New OpenCvSharp.CascadeClassifier(fileName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Classifier.Dispose()
        End Sub
    End Class

    ''' <summary>One frame.</summary>
    Public Class Mat
        Public ReadOnly Property Bitmap As Bitmap

        Friend Sub New(frame As Bitmap)
            Bitmap = frame
        End Sub

        Public Function DetectHaarCascade(haar As HaarCascade) As Rectangle()
            Using stream As New MemoryStream()
                Bitmap.Save(stream, Imaging.ImageFormat.Bmp)
                Using gray = OpenCvSharp.Cv2.ImDecode(stream.ToArray(), OpenCvSharp.ImreadModes.Grayscale)
                    Return haar.Classifier.DetectMultiScale(gray).
                        Select(Function(r) New Rectangle(r.X, r.Y, r.Width, r.Height)).ToArray()
                End Using
            End Using
        End Function

        Public Sub Draw(rect As Rectangle, color As Color, thickness As Integer)
            Using g = Graphics.FromImage(Bitmap), pen As New Pen(color, thickness)
                g.DrawRectangle(pen, rect)
            End Using
        End Sub
    End Class

End Namespace
