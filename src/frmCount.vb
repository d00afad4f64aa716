' A Windows Forms screen for counting vehicles by hand while stepping through a video read with
' Emgu CV. Opening a video also looks for a file beside it with the extension swapped for "cfk".
' If one exists, its records are reloaded and counting resumes at the last saved point. A timer
' advances the video one frame per tick and draws an optional horizontal reference line set by
' clicking the picture. Keys or buttons append records to a shared list, which is rewritten to the
' cfk file on closing and tallied by type on export.
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing

Public Class frmCount
    Inherits System.Windows.Forms.Form

    Private capturez As Capture
    Private FrameRate, TotFrames, frameNum, vidTime As Integer
    ''' <summary>
    ''' Number given to the next recorded vehicle: it starts at 1, and after a reload it is the last
    ''' saved number plus one.
    ''' </summary>
    Private vehNo As Integer = 1
    ''' <summary>
    ''' Holds strData records in the order they were recorded; the close handler saves them and the
    ''' export handler counts them.
    ''' </summary>
    Dim dynArray As New ArrayList() ' ArrayList
    Public Structure strData
        Dim vehNo As Integer, frameNum As Integer, vidTime As Double, vehType As String
        ''' <summary>
        ''' The invariant culture keeps a period as the decimal separator, which Val expects when
        ''' the line is read back on reload.
        ''' </summary>
        Overrides Function ToString() As String
            Return vehNo & "," & frameNum & "," & vidTime.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vehType
        End Function

    End Structure
    ''' <summary>
    ''' y is the reference line's row in the 1280x720 frame, and 0 means no line; interval keeps the
    ''' timer interval across a seek.
    ''' </summary>
    Dim y, interval As Integer
    Dim strm As System.IO.StreamReader
    Dim FileName, FileOpen As String
    Private Sub frmCount_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' FileOpen stays empty until a video is chosen, so closing before that writes nothing.
        If FileOpen <> "" Then
            ' Dropping the last three characters keeps the dot, so "road.avi" becomes "road." and
            ' the data file is "road.cfk".
            FileOpen = FileOpen.Remove(FileOpen.Length - 3)
            ' Deleting, creating, then appending leaves the file holding only the current list,
            ' with each record ending in CRLF.
            If System.IO.File.Exists(FileOpen & "cfk") Then
                System.IO.File.Delete(FileOpen & "cfk")
            End If
            Dim fs As System.IO.FileStream = _
            System.IO.File.Create(FileOpen & "cfk")
            fs.Close()
            Dim line As New System.Text.StringBuilder()

            For Each T As Object In dynArray
                line.Append(T.ToString & vbCrLf)

            Next
            ' Line contains the csv stuff ready.
            System.IO.File.AppendAllText(FileOpen & "cfk", line.ToString)
        End If
        frmMain.Show()

    End Sub
    Private Sub frmCount_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Like the buttons, the keys wait until a video is open.
        If Not cmdPause.Enabled Then
            Exit Sub
        End If
        ' U stands for Bus because B is already Bike; S, F, Space and G do the same as the speed,
        ' pause and goto buttons.
        Select Case e.KeyCode
            Case Keys.A
                addStr("Auto")
            Case Keys.B
                addStr("Bike")
            Case Keys.C
                addStr("Car")
            Case Keys.H
                addStr("Heavy")
            Case Keys.U
                addStr("Bus")
            Case Keys.L
                addStr("LCV")
            Case Keys.M
                addStr("Multi Axle")
            Case Keys.S
                cmdSlow_Click(sender, e)
            Case Keys.F
                cmdFast_Click(sender, e)
            Case Keys.Space
                cmdPause_Click(sender, e)
            Case Keys.G
                cmdGoTo_Click(sender, e)
        End Select
    End Sub
    Private Sub frmCount_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer1.Enabled = False
        cmdFast.Enabled = False
        cmdGoTo.Enabled = False
        cmdPause.Enabled = False
        cmdSlow.Enabled = False
        ' KeyPreview lets the form see key presses before the focused control does.
        Me.KeyPreview = True
        Me.WindowState = FormWindowState.Maximized
    End Sub
    ''' <summary>
    ''' The frame and time come from the text boxes, so a record holds the values shown at the last
    ''' txtBoxes refresh; the text is converted implicitly to Integer and Double.
    ''' </summary>
    Private Sub addStr(ByVal str As String)
        Dim RS As New strData()
        RS.frameNum = txtFrameNo.Text
        RS.vehNo = vehNo
        RS.vidTime = txtTime.Text
        RS.vehType = str
        vehNo = vehNo + 1
        txtVehNo.Text = vehNo
        dynArray.Add(RS)

    End Sub
    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        OpenFileDialog1.ShowDialog()
    End Sub
    Private Sub txtBoxes()
        txtFrameNo.Text = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES)
        ' The position is read in milliseconds and shown in seconds, so 2500 ms appears as 2.5.
        txtTime.Text = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_MSEC) / 1000
        txtTotFrames.Text = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_FRAME_COUNT)
        txtVehNo.Text = vehNo.ToString
    End Sub
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        FileOpen = OpenFileDialog1.FileName
        Dim stringMain As String = FileOpen.Remove(FileOpen.Length - 3)
        Try
            capturez = New Capture(OpenFileDialog1.FileName)
            ' Seeks to frame 1 and shows it as a preview before playback starts.
            capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES, 1)
            Dim img As Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame()
            PictureBox1.Image = img.ToBitmap
            FrameRate = CInt(capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_FPS))
            frameNum = CInt(capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES))
            TotFrames = CInt(capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_FRAME_COUNT))
            txtTotFrames.Text = TotFrames
            txtBoxes()
            ' An empty cfk file is treated as if no saved data existed.
            If System.IO.File.Exists(stringMain & "cfk") AndAlso FileLen(stringMain & "cfk") > 0 Then
                Dim Str As New System.IO.StreamReader(stringMain & "cfk")
                Dim lines() As String
                Dim fields() As String
                lines = Split(Str.ReadToEnd(), vbCrLf)
                Str.Close()
                ' Every record ends in CRLF, so Split leaves one empty element at the end. With
                ' three records there are four elements, and the loop runs from 0 to 2.
                For x As Integer = 0 To lines.Length - 2
                    fields = Split(lines(x), ",")
                    Dim RS As New strData()
                    RS.vehNo = Val(fields(0))
                    RS.frameNum = Val(fields(1))
                    RS.vidTime = Val(fields(2))
                    RS.vehType = fields(3)
                    dynArray.Add(RS)
                    ' Each pass overwrites the counter, so after the loop the next number is one
                    ' more than the last line's number.
                    txtVehNo.Text = Val(fields(0)) + 1
                    vehNo = txtVehNo.Text
                Next
                ' fields still holds the last record, so the video seeks to that record's time;
                ' 12.4 s becomes 12400 ms.
                capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_MSEC, Val(fields(2)) * 1000)
                img = capturez.RetrieveBgrFrame()
                PictureBox1.Image = img.ToBitmap
                cmdGoTo.Enabled = True
                cmdPause.Enabled = True
                cmdFast.Enabled = True
                cmdSlow.Enabled = True
                PictureBox1.Enabled = True
                txtBoxes()
                MsgBox("Previous data loaded successfully. Continue counting")
            Else
                cmdGoTo.Enabled = True
                cmdFast.Enabled = True
                cmdPause.Enabled = True
                cmdSlow.Enabled = True
                PictureBox1.Enabled = True
            End If
            ' Disabling Open limits the form to one video.
            cmdOpen.Enabled = False

        Catch ex As Exception
            ' Any failure while opening the video or parsing a saved line, for example a line with
            ' fewer than four fields, ends up here.
            MessageBox.Show("File format not supported")
            OpenFileDialog1.Reset()

        End Try

    End Sub
    Private Sub cmdPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPause.Click
        ' The button text tracks whether playback is running, and cmdGoTo_Click reads it to decide
        ' whether to resume.
        If Timer1.Enabled = False Then
            Timer1.Enabled = True
            cmdPause.Text = "Pause"
        Else
            Timer1.Enabled = False
            cmdPause.Text = "Play"
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        pctBoxDisplay()
        txtBoxes()

    End Sub
    Private Sub pctBoxDisplay()
        ' Moves the position forward one frame before retrieving, so every call shows the next
        ' frame.
        capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES, capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES) + 1)
        Dim img As Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame()
        ' Past the last frame there is none, and playback stops.
        If img Is Nothing Then
            Timer1.Enabled = False
            cmdPause.Text = "Play"
            Exit Sub
        End If
        ' Frames are scaled to 1280x720, which is why the reference line loops stop at 1279 and
        ' 719.
        Dim img1 As Image(Of Bgr, Byte) = img.Resize(1280, 720, Emgu.CV.CvEnum.INTER.CV_INTER_CUBIC)
        Dim tmpBMP As New Bitmap(img1.ToBitmap)
        If y <> 0 Then
            For x As Integer = 0 To 1279
                ' The reference line is a 4-pixel band from y-2 to y+1, cut at the bitmap's edges. A
                ' y of 0 means no line has been marked.
                For yz As Integer = Math.Max(y - 2, 0) To Math.Min(y + 1, 719)
                    tmpBMP.SetPixel(x, yz, Color.GreenYellow)
                Next
            Next
        End If
        PictureBox1.Image = tmpBMP
    End Sub
    Private Sub cmdSlow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSlow.Click
        ' Doubling the tick interval halves playback speed, so 100 ms becomes 200 ms.
        Timer1.Interval = Timer1.Interval * 2
        interval = Timer1.Interval
    End Sub
    Private Sub cmdFast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFast.Click
        If Timer1.Interval = 1 Then
            MsgBox("Cannot increase the speed. Limit reached")
            Exit Sub
        End If
        ' The Double result is rounded to an Integer, so 100 gives 50, 25, 12, 6, 3, 2 (1.5 rounds
        ' to even) and then 1, where the check above stops further halving.
        Timer1.Interval = Timer1.Interval / 2
        interval = Timer1.Interval
    End Sub
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' MousePosition is in screen coordinates, so it is turned into PictureBox coordinates.
        y = PictureBox1.PointToClient(MousePosition).Y
        ' Redrawing to show the line also moves the video forward one frame.
        pctBoxDisplay()

    End Sub
    Private Sub cmdGoTo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGoTo.Click
        interval = Timer1.Interval
        ' Stopping the timer keeps frames from advancing while the input box is open.
        Timer1.Enabled = False
        Dim seekTime As Integer
        Try
            ' A non-integer entry or Cancel fails the Integer conversion. A seek past the end
            ' leaves no frame, and ToBitmap then fails. Both cases reach the message below.
            seekTime = InputBox("Enter the seek time of video in seconds", "Goto Time", 0)
            capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_MSEC, seekTime * 1000)
            Dim img As Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame()
            PictureBox1.Image = img.ToBitmap
        Catch ex As Exception
            MsgBox("Entered value greater than length of video or you did not enter an integer value")
        End Try
        ' Playback resumes only if it was running before the seek.
        If cmdPause.Text = "Pause" Then
            Timer1.Enabled = True
        End If
        Timer1.Interval = interval
        txtBoxes()
    End Sub
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        SaveFileDialog1.ShowDialog()

    End Sub
    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        ' Creating the file empties any existing file, so it ends up holding only the header and a
        ' single row of counts.
        Dim fs As System.IO.FileStream = _
        System.IO.File.Create(SaveFileDialog1.FileName)
        fs.Close()
        Dim auto, bike, bus, car, heavy, multi, lcv As Integer
        For Each T As Object In dynArray
            Dim fields() As String
            ' The vehicle type is the fourth comma-separated field of a record's ToString output.
            fields = Split(T.ToString, ",")
            Select Case fields(3)
                Case "Auto"
                    auto = auto + 1
                Case "Bike"
                    bike = bike + 1
                Case "Car"
                    car = car + 1
                Case "Heavy"
                    heavy = heavy + 1
                Case "Bus"
                    bus = bus + 1
                Case "Multi Axle"
                    multi = multi + 1
                Case "LCV"
                    lcv = lcv + 1
            End Select
        Next
        ' The header's column order matches the order the counts are written in.
        System.IO.File.AppendAllText(SaveFileDialog1.FileName, "Auto, Bike, Car, Bus, Heavy, Multi Axle, LCV" & vbCrLf & auto & "," & bike & "," & car & "," & bus & "," & heavy & "," & multi & "," & lcv)
        ' xdg-open hands the file to the desktop's default application for it.
        Diagnostics.Process.Start("xdg-open", SaveFileDialog1.FileName)
    End Sub
    Private Sub cmdPause_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPause.GotFocus
        ' Moving focus off the button means a Space press is handled only by the form's key
        ' handler and does not also click the button, which would toggle playback twice.
        Me.PictureBox1.Focus()

    End Sub
End Class
