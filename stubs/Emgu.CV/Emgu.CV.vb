' Stand-in for the Emgu CV 2.x video library, which no registry here serves. It holds only the
' members the forms call, and decodes the video with Debian's ffprobe and ffmpeg, one ffmpeg run
' for each frame retrieved.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Emgu.CV.CvEnum
    Public Enum CAP_PROP
        CV_CAP_PROP_POS_MSEC = 0
        CV_CAP_PROP_POS_FRAMES = 1
        CV_CAP_PROP_FPS = 5
        CV_CAP_PROP_FRAME_COUNT = 7
    End Enum

    Public Enum INTER
        CV_INTER_CUBIC
    End Enum
End Namespace

Namespace Emgu.CV.Structure
    ''' <summary>Colour type of a frame: blue, green and red bytes.</summary>
    Public NotInheritable Class Bgr
    End Class
End Namespace

Namespace Emgu.CV
    Public Class Image(Of TColor, TDepth)
        Private ReadOnly picture As Bitmap

        Friend Sub New(ByVal picture As Bitmap)
            Me.picture = picture
        End Sub

        ''' <summary>
        ''' The interpolation argument is ignored in this stub, which always draws high-quality
        ''' bicubic, unlike Emgu, which uses the mode passed.
        ''' </summary>
        Public Function Resize(ByVal width As Integer, ByVal height As Integer, ByVal interpolation As CvEnum.INTER) As Image(Of TColor, TDepth)
            ' CV_INTER_CUBIC is the only interpolation the callers ask for.
            Dim scaled As New Bitmap(width, height, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(scaled)
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.DrawImage(picture, 0, 0, width, height)
            End Using
            Return New Image(Of TColor, TDepth)(scaled)
        End Function

        Public Function ToBitmap() As Bitmap
            Return New Bitmap(picture)
        End Function
    End Class

    ''' <summary>
    ''' A video file read frame by frame. The position is the index of the current frame, 0 being
    ''' the first; retrieving a frame does not move it.
    ''' </summary>
    Public Class Capture
        Private ReadOnly fileName As String
        Private ReadOnly width, height, frameCount As Integer
        Private ReadOnly fps As Double
        Private position As Integer

        Public Sub New(ByVal fileName As String)
            Me.fileName = fileName
            Dim info As New Dictionary(Of String, String)
            Dim report As String = System.Text.Encoding.ASCII.GetString(Run("ffprobe", "-v error -select_streams v:0 -count_packets -show_entries stream=width,height,r_frame_rate,nb_read_packets -of default=noprint_wrappers=1 """ & fileName & """"))
            For Each line As String In report.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim pair As String() = line.Split("="c)
                info(pair(0)) = pair(1)
            Next
            If Not info.ContainsKey("width") Then
                Throw New IOException(fileName & " holds no video stream")
            End If
            width = CInt(info("width"))
            height = CInt(info("height"))
            frameCount = CInt(info("nb_read_packets"))
            Dim rate As String() = info("r_frame_rate").Split("/"c)
            fps = Double.Parse(rate(0), Globalization.CultureInfo.InvariantCulture) / Double.Parse(rate(1), Globalization.CultureInfo.InvariantCulture)
        End Sub

        Public Function GetCaptureProperty(ByVal index As CvEnum.CAP_PROP) As Double
            Select Case index
                Case CvEnum.CAP_PROP.CV_CAP_PROP_FPS
                    Return fps
                Case CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_COUNT
                    Return frameCount
                Case CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES
                    Return position
                ' Every property not listed, not only POS_MSEC, gives the position in milliseconds
                ' in this stub, unlike OpenCV, which returns each property's own value.
                Case Else
                    Return position * 1000 / fps
            End Select
        End Function

        ''' <summary>
        ''' Any property other than POS_MSEC, FPS and FRAME_COUNT included, is taken here as a frame
        ''' position to move to, unlike OpenCV, where setting those does not move the position.
        ''' </summary>
        Public Sub SetCaptureProperty(ByVal index As CvEnum.CAP_PROP, ByVal value As Double)
            If index = CvEnum.CAP_PROP.CV_CAP_PROP_POS_MSEC Then
                value = value * fps / 1000
            End If
            position = CInt(Math.Max(0, Math.Round(value)))
        End Sub

        ''' <summary>The current frame, or Nothing once the position is past the last frame.</summary>
        Public Function RetrieveBgrFrame() As Image(Of [Structure].Bgr, Byte)
            If position >= frameCount Then
                Return Nothing
            End If
            Dim data As Byte() = Run("ffmpeg", "-v error -ss " & ((position - 0.5) / fps).ToString(Globalization.CultureInfo.InvariantCulture) & " -i """ & fileName & """ -frames:v 1 -f rawvideo -pix_fmt bgr24 -")
            Dim rowLength As Integer = width * 3
            If data.Length < rowLength * height Then
                Return Nothing
            End If
            Dim frame As New Bitmap(width, height, PixelFormat.Format24bppRgb)
            Dim bits As BitmapData = frame.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
            For row As Integer = 0 To height - 1
                Marshal.Copy(data, row * rowLength, IntPtr.Add(bits.Scan0, row * bits.Stride), rowLength)
            Next
            frame.UnlockBits(bits)
            Return New Image(Of [Structure].Bgr, Byte)(frame)
        End Function

        ''' <summary>Runs a program and returns what it wrote; throws when it fails.</summary>
        Private Shared Function Run(ByVal program As String, ByVal arguments As String) As Byte()
            Dim start As New ProcessStartInfo(program, arguments)
            start.UseShellExecute = False
            start.RedirectStandardOutput = True
            start.RedirectStandardError = True
            Using proc As Process = Process.Start(start)
                Dim errors As Task(Of String) = proc.StandardError.ReadToEndAsync()
                Dim output As New MemoryStream()
                proc.StandardOutput.BaseStream.CopyTo(output)
                proc.WaitForExit()
                If proc.ExitCode <> 0 Then
                    Throw New IOException(program & ": " & errors.Result)
                End If
                Return output.ToArray()
            End Using
        End Function
    End Class
End Namespace
