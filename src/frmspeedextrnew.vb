' Plays a video frame by frame, calibrates it from four clicked image points and the known length
' and breadth of a rectangle, and logs when each vehicle enters and leaves so its speed can be
' worked out. Opening a video reloads any .cfg calibration and .cfl time records saved beside it.
' Otherwise four clicks on PictureBox1 fill dynArray, and the fourth makes camPar solve swing,
' tilt, focal length, pan and camera height. After that, a vehicle key pressed twice turns time1
' and the current time into a strSpeed record in arrSpeed. Timer1 drives playback through
' pctBoxDisplay and txtBoxes, closing the form writes both side files, and export writes each
' record's speed as length divided by elapsed time.
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports System.Text
Imports System.IO
Imports System.Math
Public Class frmspeedextrnew


    ''' <summary>
    ''' Open video; it stays Nothing until a file is chosen, which is what the key and pause
    ''' handlers test before touching it.
    ''' </summary>
    Dim capturez As Capture
    Dim FrameRate As Integer
    Dim TotFrames As Integer
    Dim frameNum As Integer
    ''' <summary>
    ''' Current position in milliseconds, stored as a whole number; txtTime shows it divided by
    ''' 1000, as seconds.
    ''' </summary>
    Dim vidTime As Integer
    ''' <summary>
    ''' Number the next vehicle record will get: it starts at 1, rises by one per completed record
    ''' and, after a .cfl reload, becomes the last saved number plus one.
    ''' </summary>
    Dim vehNo As Integer = 1
    ''' <summary>
    ''' strData calibration points in click order; drawing and camPar use only the first four, and
    ''' the close handler saves them only when at least four exist.
    ''' </summary>
    Dim dynArray As New ArrayList
    ''' <summary>
    ''' strSpeed records in the order they were completed.
    ''' </summary>
    Dim arrSpeed As New ArrayList
    ''' <summary>
    ''' Camera values solved by camPar and read by realX, realY and the helper functions; they stay
    ''' 0 until camPar runs.
    ''' </summary>
    Dim swngAngle As Double
    Dim panAngle As Double
    Dim tiltAngle As Double
    Dim focalLength As Double
    Dim camHeight As Double
    ''' <summary>
    ''' Image coordinates of the first four calibration points, copied in by camPar and read by U
    ''' and V.
    ''' </summary>
    Dim ptX(3) As Integer
    Dim ptY(3) As Integer
    ''' <summary>
    ''' One clicked point, with the frame, time, vehicle number and list type that were current at
    ''' the click.
    ''' </summary>
    Public Structure strData
        Dim vehNo As Integer
        Dim frameNum As Integer
        Dim vidTime As Double
        Dim vehType As String
        Dim x, y As Integer

        ''' <summary>
        ''' Comma-separated line saved to .cfg and split back by the loader and colorPctBx, with
        ''' fields 4 and 5 holding x and y. The invariant culture keeps the decimal separator a
        ''' period, which Val reads back and which cannot clash with the comma separators.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return CStr(vehNo) & "," & CStr(frameNum) & "," & vidTime.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vehType & "," & CStr(x) & "," & CStr(y)
        End Function

        ''' <summary>
        ''' Same layout, but x and y become ground coordinates from realX and realY, which use the
        ''' camera values camPar solved.
        ''' </summary>
        Function realvalues() As String
            Return CStr(vehNo) & "," & CStr(frameNum) & "," & CStr(vidTime) & "," & vehType & "," & CStr(frmspeedextrnew.realX(x, y)) & "," & CStr(frmspeedextrnew.realY(x, y))
        End Function

    End Structure
    ''' <summary>
    ''' One vehicle passage: vidTime1 is the time at the first key press, vidTime2 the time at the
    ''' second, and frameNum the frame shown at the second.
    ''' </summary>
    Public Structure strSpeed
        Dim vehNo As Integer
        Dim frameNum As Integer
        Dim vidTime1, vidTime2 As Double
        Dim vehType As String

        ''' <summary>
        ''' Line format of the .cfl file; the loader reads the five fields back by position.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return CStr(vehNo) & "," & CStr(frameNum) & "," & vidTime1.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vidTime2.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vehType
        End Function

        ''' <summary>
        ''' Export line: the ToString fields plus speed = length / (vidTime2 - vidTime1). For
        ''' example, length 20 with times 3.5 and 5.5 gives 20 / 2 = 10. Equal times divide a Double
        ''' by zero, which yields Infinity or NaN rather than an exception.
        ''' </summary>
        Function speeddata() As String
            Return CStr(vehNo) & "," & CStr(frameNum) & "," & vidTime1.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vidTime2.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vehType & "," & (frmspeedextrnew.length / (vidTime2 - vidTime1)).ToString(Globalization.CultureInfo.InvariantCulture)
        End Function


    End Structure
    ''' <summary>
    ''' Rectangle sides, entered at the fourth calibration click or read from .cfg; length is the
    ''' distance used for every speed.
    ''' </summary>
    Dim length As Double
    Dim breadth As Double
    ''' <summary>
    ''' Start time of the vehicle entry in progress; 0 means none is pending, so a first press made
    ''' at exactly 0 s sets it to 0 again and does not count as a start.
    ''' </summary>
    Dim time1 As Double
    Dim strm As StreamReader

    ''' <summary>
    ''' FileOpen is the chosen video path; the side files are named by cutting its last three
    ''' characters and adding cfg or cfl.
    ''' </summary>
    Dim FileName, FileOpen As String

    ''' <summary>
    ''' Writes .cfg once and rewrites .cfl, so reopening the same video picks up the calibration and
    ''' records.
    ''' </summary>
    Private Sub frmSpeedExtrNew_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If dynArray.Count >= 4 Then

            If FileOpen <> "" Then
                ' For C:\v\clip.avi, removing three characters gives C:\v\clip., so the file is
                ' C:\v\clip.cfg. An existing .cfg is left unchanged.
                Dim s As String = FileOpen.Remove(FileOpen.Length - 3)
                If Not File.Exists(s & "cfg") Then
                    Dim fs As FileStream = File.Create(s & "cfg")

                    fs.Close()
                    Dim builder As New StringBuilder
                    For Each vp As Object In dynArray
                        builder.Append(vp.ToString() & vbNewLine)
                    Next
                    ' The trailer is a line holding 0, then length, then breadth. The loader finds
                    ' length and breadth by counting back from the end, so this order must match
                    ' it.
                    builder.Append("0" & vbNewLine & CStr(length) & vbNewLine & CStr(breadth))
                    File.AppendAllText(s & "cfg", builder.ToString() & vbNewLine)
                End If
            End If
        End If

        If FileOpen <> "" Then

            ' FileOpen is cut in place, so after this it no longer holds the full video path.
            FileOpen = FileOpen.Remove(FileOpen.Length - 3)
            ' .cfl is always replaced, so it holds exactly the current arrSpeed, even when that
            ' list is empty.
            If File.Exists(FileOpen & "cfl") Then
                File.Delete(FileOpen & "cfl")

            End If

            Dim fs As FileStream = File.Create(FileOpen & "cfl")

            fs.Close()
            Dim builder As New StringBuilder
            For Each vp As Object In arrSpeed
                builder.Append(vp.ToString() & vbNewLine)

            Next

            File.AppendAllText(FileOpen & "cfl", builder.ToString())

        End If

        frmMain.Show()
    End Sub

    ''' <summary>
    ''' Vehicle keys work in pairs: the first press of any of them stores the current time in time1,
    ''' and the second completes a record whose type comes from that second key, whichever key
    ''' started it. S, F, Space and G act like the slow, fast, play/pause and go-to buttons.
    ''' </summary>
    Private Sub frmSpeedExtrNew_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The keys wait until a video is open.
        If capturez Is Nothing Then
            Exit Sub
        End If
        Select Case e.KeyCode

            Case Keys.A
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("Auto")
                    time1 = 0
                End If


            Case Keys.B
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("Bike")
                    time1 = 0
                End If


            Case Keys.C 'Car
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("Car")
                    time1 = 0
                End If

            Case Keys.H 'Heavy
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("Heavy")
                    time1 = 0
                End If

            Case Keys.U 'Bus
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("Bus")
                    time1 = 0
                End If

            Case Keys.M 'Multi Axle
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("Multi Axle")
                    time1 = 0
                End If

            Case Keys.L 'LCV
                If time1 = 0 Then
                    time1 = CDbl(txtTime.Text)
                Else
                    addStr("LCV")
                    time1 = 0
                End If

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
    ''' <summary>
    ''' Builds the record with time1 as start and the displayed time and frame as end, then advances
    ''' vehNo and its text box; the caller resets time1 afterwards.
    ''' </summary>
    Private Sub addStr(ByVal str As String)
        Dim strVeh As New strSpeed
        strVeh.frameNum = CInt(txtFrameNo.Text)
        strVeh.vehNo = vehNo
        strVeh.vidTime1 = time1
        strVeh.vidTime2 = CDbl(txtTime.Text)
        strVeh.vehType = str

        vehNo = vehNo + 1
        txtVehNo.Text = vehNo

        arrSpeed.Add(strVeh)


    End Sub
    ''' <summary>
    ''' KeyPreview lets the form receive key presses before the focused control, so the vehicle keys
    ''' work whichever control has focus. Seeking, export and clicks on the picture stay off until a
    ''' video opens.
    ''' </summary>
    Private Sub frmSpeedExtrNew_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmdGoTo.Enabled = False
        cmdExport.Enabled = False
        PictureBox1.Enabled = False
        KeyPreview = True
    End Sub

    ''' <summary>
    ''' Refreshes the frame number, the time in seconds and the next vehicle number from the
    ''' capture's current position. xy and addStr read these fields and boxes, so this must run
    ''' after each seek or step.
    ''' </summary>
    Private Sub txtBoxes()
        frameNum = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES)
        txtFrameNo.Text = frameNum
        vidTime = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_MSEC)
        txtTime.Text = vidTime / 1000
        txtVehNo.Text = vehNo
    End Sub

    ''' <summary>
    ''' Opens the video, shows frame 1 and restores earlier work from the .cfg and .cfl files beside
    ''' it. Any exception while opening or reading shows one format message and resets the dialog,
    ''' and the open button stays enabled.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        FileOpen = OpenFileDialog1.FileName

        Dim s As String = FileOpen.Remove(FileOpen.Length - 3)


        Try


            capturez = New Emgu.CV.Capture(OpenFileDialog1.FileName)


            capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES, 1)
            Dim image As Emgu.CV.Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame
            Dim bmp As Bitmap = image.ToBitmap
            bmp = CalRectangle(bmp)
            PictureBox1.Image = bmp
            FrameRate = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_FPS)
            frameNum = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES)
            TotFrames = capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_FRAME_COUNT)
            txtTotFrames.Text = TotFrames

            txtBoxes()

            If (File.Exists(s & "cfg")) Then

                strm = New StreamReader(s & "cfg")
                Dim array As String() = Split(strm.ReadToEnd(), vbNewLine)
                strm.Close()
                ' Every line except the last four is a point; the last four are the 0 line,
                ' length, breadth and the empty string after the final newline. With two points
                ' the split gives six elements: indices 0 and 1 are points, length is at 6-3=3 and
                ' breadth at 6-2=4.
                For lineIndex = 0 To array.Length - 5


                    Dim splitline As String() = Split(array(lineIndex), ",")
                    Dim strv As New strData
                    strv.vehNo = CInt(Val(splitline(0)))
                    strv.frameNum = CInt(Val(splitline(1)))
                    strv.vidTime = Val(splitline(2))
                    strv.vehType = splitline(3)
                    strv.x = CInt(Val(splitline(4)))
                    strv.y = CInt(Val(splitline(5)))

                    dynArray.Add(strv)
                    ' txtVehNo was just set from vehNo by txtBoxes, so vehNo keeps its value here.
                    vehNo = CInt(txtVehNo.Text)
                Next
                length = Val(array(array.Length - 3))
                breadth = Val(array(array.Length - 2))
                cmdGoTo.Enabled = True
                cmdExport.Enabled = True
                PictureBox1.Enabled = True
                MsgBox("Video calibration completed using earlier calibration pattern. Continue the speed extraction")

                If (File.Exists(s & "cfl")) Then
                    strm = New StreamReader(s & "cfl")
                    array = Split(strm.ReadToEnd(), vbNewLine)
                    strm.Close()
                    ' The last split element is the empty string after the final newline, so it is
                    ' skipped, and an empty file gives no records. Each record's number plus one
                    ' becomes vehNo, which ends one past the last line read.
                    For lineIndex = 0 To array.Length - 2
                        Dim splitline As String() = Split(array(lineIndex), ",")

                        Dim strv As New strSpeed
                        strv.vehNo = CInt(Val(splitline(0)))
                        strv.frameNum = CInt(Val(splitline(1)))
                        strv.vidTime1 = Val(splitline(2))
                        strv.vidTime2 = Val(splitline(3))
                        strv.vehType = splitline(4)

                        arrSpeed.Add(strv)
                        txtVehNo.Text = CStr(Val(splitline(0)) + 1)
                        vehNo = CInt(txtVehNo.Text)

                    Next
                    ' The current frame is redrawn with the rectangle, and clicks are turned off
                    ' because calibration was already restored.
                    pctBoxDisplay(0)
                    cmdGoTo.Enabled = True
                    cmdPause.Enabled = True
                    cmdFast.Enabled = True
                    cmdSlow.Enabled = True
                    PictureBox1.Enabled = False
                    txtBoxes()

                End If


            Else
                ' With no .cfg, calibration starts, and the type list stays off until the fourth
                ' point is clicked.
                MessageBox.Show("Click the 4 calibration points on the image", "Calibration")
                cmdGoTo.Enabled = True
                PictureBox1.Enabled = True
                lstVehType.Enabled = False
                cmdExport.Enabled = True


            End If
            ' Once a video opens successfully, no other can be opened in this form session.
            cmdOpen.Enabled = False
        Catch ex As Exception
            MessageBox.Show("File format not supported")
            OpenFileDialog1.Reset()

        End Try

    End Sub

    Private Sub cmdPause_Click(sender As Object, e As EventArgs) Handles cmdPause.Click
        ' There is nothing to play until a video is open.
        If capturez Is Nothing Then
            Exit Sub
        End If
        If Not Timer1.Enabled Then
            Timer1.Enabled = True
            cmdPause.Text = "Pause"
        Else
            Timer1.Enabled = False
            cmdPause.Text = "Play"
        End If

    End Sub

    ''' <summary>
    ''' Doubling the tick interval halves the playback rate.
    ''' </summary>
    Private Sub cmdSlow_Click(sender As Object, e As EventArgs) Handles cmdSlow.Click
        Timer1.Interval = Timer1.Interval * 2

    End Sub

    ''' <summary>
    ''' Halving rounds with CInt, which rounds halves to even, so 100 goes 50, 25, 12, 6, 3, 2, 1,
    ''' and at 1 the speed-up is refused.
    ''' </summary>
    Private Sub cmdFast_Click(sender As Object, e As EventArgs) Handles cmdFast.Click
        If Timer1.Interval = 1 Then
            MsgBox("Cannot increase the speed. Limit reached")

        Else
            Timer1.Interval = CInt(Timer1.Interval / 2)
        End If

    End Sub

    ''' <summary>
    ''' Records a calibration point at the mouse position inside PictureBox1, stamped with the
    ''' frameNum field and the texts of txtTime and lstVehType.
    ''' </summary>
    Private Sub xy()
        Dim xyStructure As New strData

        xyStructure.frameNum = frameNum
        xyStructure.vehNo = vehNo
        xyStructure.vidTime = CDbl(txtTime.Text)
        xyStructure.vehType = lstVehType.Text
        ' The screen cursor position is turned into the click point inside PictureBox1.
        xyStructure.x = PictureBox1.PointToClient(MousePosition).X
        xyStructure.y = PictureBox1.PointToClient(MousePosition).Y

        dynArray.Add(xyStructure)


    End Sub

    ''' <summary>
    ''' Each of the first four clicks adds a point and redraws; the fourth also asks for the
    ''' rectangle sides and runs camPar. Later clicks add nothing, unless tilt fails and clears
    ''' dynArray, which restarts at the first point.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

        If dynArray.Count <= 2 Then
            xy()
            colorPctBx(CInt(txtFrameNo.Text), 0, 0)
        ElseIf dynArray.Count = 3 Then
            xy()
            colorPctBx(CInt(txtFrameNo.Text), 0, 0)
            lstVehType.Enabled = True

            Try

                ' For "20,5", length is 20 and breadth 5. A reply without a comma fails at
                ' sides(1), and text that is not a number fails the conversion; both show the
                ' message, keep the previous length and breadth, and camPar still runs with them.
                Dim s As String = InputBox("Enter the length and width of the proposed rectangle in 'L,B' ordered pair format", "Length and Breadth")
                Dim sides As Array = Split(s, ",")
                length = sides(0)
                breadth = sides(1)
            Catch ex As Exception
                MsgBox("You did not enter the values in the specified format", MsgBoxStyle.Exclamation, "Error")
            End Try
            camPar(dynArray, length, breadth)


        End If
    End Sub

    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        OpenFileDialog1.ShowDialog()
    End Sub


    ''' <summary>
    ''' Skips one vehicle number and turns seeking and the type list back on.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtVehNo.Text = vehNo + 1
        vehNo = vehNo + 1
        cmdGoTo.Enabled = True
        lstVehType.Enabled = True

    End Sub


    ''' <summary>
    ''' Removes the most recent calibration point; dynArray must hold at least one.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim loc As Integer
        loc = dynArray.Count
        dynArray.RemoveAt(loc - 1)


    End Sub

    ''' <summary>
    ''' a = 1 steps one frame forward, a = 0 sets the position to itself before retrieving, and any
    ''' other value leaves the position alone. The frame is scaled to 1280 by 720 and the
    ''' calibration lines are drawn on it.
    ''' </summary>
    Private Sub pctBoxDisplay(ByVal a As Integer)

        If a = 1 Then
            capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES, capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES) + 1)
        ElseIf a = 0 Then
            capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES, capturez.GetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_FRAMES))
        End If
        Dim image2 As Emgu.CV.Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame
        ' A playback step past the last frame finds none, and playback stops.
        If image2 Is Nothing And a = 1 Then
            Timer1.Enabled = False
            cmdPause.Text = "Play"
            Exit Sub
        End If
        Dim fnlimage As Emgu.CV.Image(Of Bgr, Byte) = image2.Resize(1280, 720, INTER.CV_INTER_CUBIC)
        Dim img As New Bitmap(fnlimage.ToBitmap)
        CalRectangle(img)
        PictureBox1.Image = img


    End Sub

    ''' <summary>
    ''' Redraws the current frame, marking the calibration points clicked on frame clrframeNum, and
    ''' adds the rectangle lines once two points exist.
    ''' </summary>
    Private Sub colorPctBx(ByVal clrframeNum As Integer, ByVal isNxt As Integer, ByVal time As Double)
        Dim framegrab As Emgu.CV.Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame
        Dim fnlimage As Emgu.CV.Image(Of Bgr, Byte) = framegrab.Resize(1280, 720, INTER.CV_INTER_CUBIC)
        Dim img As New Bitmap(fnlimage.ToBitmap)
        Dim arraystr As String
        For Each vp As Object In dynArray
            arraystr = vp.ToString()

            Dim array As Array = Split(arraystr, ",")
            ' In the text line, field 1 is the frame number and fields 4 and 5 are x and y.
            If Val(array(1)) = clrframeNum Then
                ' Marks each point with a 4 by 6 pixel block ending at the point, cut at the
                ' bitmap's edges. Only points whose frame equals clrframeNum are marked.
                Dim k As Double = Max(Val(array(4)) - 3, 0)
                Dim mn As Double = Val(array(4))
                While k <= mn
                    Dim l As Double = Max(Val(array(5)) - 5, 0)

                    Dim mx As Double = Val(array(5))

                    While l <= mx


                        img.SetPixel(k, l, Color.GreenYellow)
                        l = l + 1
                    End While
                    k = k + 1

                End While


            End If

        Next
        If dynArray.Count > 1 Then
            img = CalRectangle(img)

        End If

        PictureBox1.Image = img
        txtBoxes()
    End Sub

    ''' <summary>
    ''' Draws on pic in place and returns it. Lines join points 0–1, 0–2, 2–3 and 1–3, so point 3 is
    ''' the corner opposite point 0, and the sides appear one by one as points are clicked. With an
    ''' empty list, count is -1 and nothing is drawn.
    ''' </summary>
    Private Function CalRectangle(ByVal pic As Bitmap) As Bitmap

        Dim X(3), Y(3) As Integer
        Dim s1 As New strData
        Dim count As Integer

        If dynArray.Count < 4 Then

            count = dynArray.Count - 1

        Else
            count = 3
        End If


        For i = 0 To count

            s1 = dynArray(i)
            X(i) = s1.x
            Y(i) = s1.y
        Next
        Dim g As Graphics = Graphics.FromImage(pic)

        Dim p As Pen = New Pen(Brushes.OrangeRed)


        If count >= 1 Then
            g.DrawLine(p, X(0), Y(0), X(1), Y(1))
        End If
        If count >= 2 Then
            g.DrawLine(p, X(0), Y(0), X(2), Y(2))
        End If
        If count >= 3 Then
            g.DrawLine(p, X(2), Y(2), X(3), Y(3))
            g.DrawLine(p, X(1), Y(1), X(3), Y(3))
        End If
        p.Dispose()
        g.Dispose()

        Return pic

    End Function

    ''' <summary>
    ''' Stops playback, seeks to a whole number of seconds (CInt rounds 2.5 to 2) and shows that
    ''' frame. The timer is left off, so play must be pressed to resume, and text that is not a
    ''' number goes to the Catch.
    ''' </summary>
    Private Sub cmdGoTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGoTo.Click
        Dim time As Integer
        Dim timerint As Integer = Timer1.Interval
        Timer1.Enabled = False
        Try
            time = CInt(InputBox("Enter the seek time for video in seconds", "Goto Time"))
            capturez.SetCaptureProperty(CAP_PROP.CV_CAP_PROP_POS_MSEC, time * 1000)
            pctBoxDisplay(0)
            Timer1.Interval = timerint
            txtBoxes()
        Catch ex As Exception
            MsgBox("Entered value greater than length of video or you did not enter an integer value")
        End Try


    End Sub

    ''' <summary>
    ''' Replaces any existing file with a CSV header plus one speeddata line per record, then opens
    ''' it with xdg-open.
    ''' </summary>
    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk

        Dim fs As FileStream = File.Create(SaveFileDialog1.FileName)

        fs.Close()
        Dim builder As New StringBuilder
        For Each vp As Object In arrSpeed
            builder.Append(vp.speeddata & vbNewLine)
        Next


        File.AppendAllText(SaveFileDialog1.FileName, "Veh No, Frame No, Start Time(s), End Time(s), Veh Type, Speed(m/s)" & vbNewLine & builder.ToString())
        Process.Start("xdg-open", SaveFileDialog1.FileName)

    End Sub

    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        SaveFileDialog1.ShowDialog()

    End Sub

    ''' <summary>
    ''' Each tick advances one frame, so the playback rate is set by Timer1.Interval, not by the
    ''' video's frame rate.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        pctBoxDisplay(1)
        txtBoxes()
    End Sub

    ''' <summary>
    ''' Reads x and y of the first four points back out of dynArray's text lines, then solves in
    ''' order: swing angle, focalTanTilt, tilt, focal length, pan and camera height. Each step needs
    ''' the ones before it, because U and V depend on swngAngle.
    ''' </summary>
    Public Sub camPar(ByVal values As ArrayList, ByVal lengthcam As Double, ByVal breadthcam As Double)

        Dim line As Array
        Dim ptNum As Integer = 0
        For Each lineread As Object In dynArray
            If ptNum = 4 Then
                Exit For
            End If
            line = Split(lineread.ToString(), ",")
            ptX(ptNum) = Val(line(4))
            ptY(ptNum) = Val(line(5))
            ptNum = ptNum + 1

        Next

        ' Swing is the arctangent of a ratio of two eight-term sums. Each term multiplies
        ' coordinate differences (alpha, beta) by a cross product (chi) over pairs of the points.
        ' A zero denominator gives plus or minus half pi, and NaN if both sums are zero.
        swngAngle = Atan( _
               (beta(ptY(1), ptY(3)) * beta(ptY(2), ptY(3)) * alpha(ptX(0), ptX(2)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) - _
               beta(ptY(0), ptY(2)) * beta(ptY(2), ptY(3)) * alpha(ptX(1), ptX(3)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) + _
               beta(ptY(0), ptY(1)) * beta(ptY(1), ptY(3)) * alpha(ptX(2), ptX(3)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) - _
               beta(ptY(1), ptY(3)) * beta(ptY(2), ptY(3)) * alpha(ptX(0), ptX(1)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) + _
               beta(ptY(0), ptY(2)) * beta(ptY(2), ptY(3)) * alpha(ptX(0), ptX(1)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) - _
              beta(ptY(0), ptY(1)) * beta(ptY(0), ptY(2)) * alpha(ptX(2), ptX(3)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) + _
               beta(ptY(0), ptY(1)) * beta(ptY(0), ptY(2)) * alpha(ptX(1), ptX(3)) * chi(ptX(2), ptY(2), ptX(3), ptY(3)) - _
              beta(ptY(0), ptY(1)) * beta(ptY(1), ptY(3)) * alpha(ptX(0), ptX(2)) * chi(ptX(2), ptY(2), ptX(3), ptY(3))) / _
               (alpha(ptX(1), ptX(3)) * alpha(ptX(2), ptX(3)) * beta(ptY(0), ptY(2)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) - _
               alpha(ptX(0), ptX(2)) * alpha(ptX(2), ptX(3)) * beta(ptY(1), ptY(3)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) + _
              alpha(ptX(0), ptX(1)) * alpha(ptX(1), ptX(3)) * beta(ptY(2), ptY(3)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) - _
               alpha(ptX(1), ptX(3)) * alpha(ptX(2), ptX(3)) * beta(ptY(0), ptY(1)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) + _
               alpha(ptX(0), ptX(2)) * alpha(ptX(2), ptX(3)) * beta(ptY(0), ptY(1)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) - _
               alpha(ptX(0), ptX(1)) * alpha(ptX(0), ptX(2)) * beta(ptY(2), ptY(3)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) + _
               alpha(ptX(0), ptX(1)) * alpha(ptX(0), ptX(2)) * beta(ptY(1), ptY(3)) * chi(ptX(2), ptY(2), ptX(3), ptY(3)) - _
               alpha(ptX(0), ptX(1)) * alpha(ptX(1), ptX(3)) * beta(ptY(0), ptY(2)) * chi(ptX(2), ptY(2), ptX(3), ptY(3))))


        ' focalTanTilt equals focalLength times Tan(tiltAngle); focalLength is derived from it below.
        Dim focalTanTilt As Double = -1 * (((V(0) * U(1) - V(1) * U(0)) * (U(2) - U(3)) - _
        (V(2) * U(3) - V(3) * U(2)) * (U(0) - U(1))) / ((V(0) - V(1)) * (U(2) - U(3)) - _
        (V(2) - V(3)) * (U(0) - U(1))))


        ' focalTanTilt, computed above, is minus the U coordinate of the point where the line
        ' through points 0 and 1 meets the line through points 2 and 3, with U and V as the
        ' rotated axes. Those lines being parallel in the image makes its denominator zero.
        Dim ratioNum As Double = (U(0) - U(1)) * focalTanTilt / (V(0) * U(1) - V(1) * U(0) + (V(0) - V(1)) * focalTanTilt)

        Dim tiltLinear As Double = (U(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - U(2) * (U(0) + focalTanTilt) * (U(1) + focalTanTilt)) / ratioNum - _
               (V(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - V(2) * (U(0) + focalTanTilt) * (U(1) + focalTanTilt))

        Dim tiltConstant As Double = U(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - U(1) * (U(0) + focalTanTilt) * (U(2) + focalTanTilt)

        Dim ratioDen As Double = V(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - V(1) * (U(0) + focalTanTilt) * (U(2) + focalTanTilt)

        ' tiltLinear and tiltConstant become the linear and constant coefficients of the quadratic in
        ' the sine of the tilt solved by tilt.
        tiltLinear = lengthcam / breadthcam * tiltLinear * (ratioNum / ratioDen)

        tiltConstant = tiltConstant * (ratioNum / ratioDen)

        tiltAngle = tilt(tiltLinear, tiltConstant)

        focalLength = focalTanTilt / Tan(tiltAngle)

        panAngle = Atan((U(0) - U(1)) * focalLength * _
        Tan(tiltAngle) / (Sin(tiltAngle) * (V(0) * U(1) - V(1) * U(0) + (V(0) - V(1)) * _
        focalLength * Tan(tiltAngle))))


        ' Height comes from the breadth and from points 0 and 2, using the solved tilt, pan and
        ' focal length.
        camHeight = breadthcam * Cos(tiltAngle) * Sin(tiltAngle) / Cos(panAngle) / _
        ((Sin(tiltAngle) * Tan(panAngle) * V(2) - U(2)) / (U(2) + _
        focalLength * Tan(tiltAngle)) - (Sin(tiltAngle) * Tan(panAngle) * _
        V(0) - U(0)) / (U(0) + focalLength * Tan(tiltAngle)))

        ' Flipping the height and adding pi to the pan leaves camHeight * Cos(panAngle) and
        ' Tan(panAngle) unchanged, so realX and realY give the same ground coordinates while the
        ' height becomes non-negative.
        If camHeight <= 0 Then
            camHeight *= -1
            panAngle += PI
        End If

    End Sub

    ''' <summary>
    ''' Solves s² + t1·s + t2 = 0 and returns the arcsine of the first root within [-1, 1], trying
    ''' the plus root first. For t1 = 0 and t2 = -0.25 the roots are 0.5 and -0.5, giving
    ''' ArcSin(0.5) = π/6. A negative discriminant makes Sqrt return NaN, both range tests fail, and
    ''' the else branch returns 0 and clears dynArray so calibration restarts.
    ''' </summary>
    Function tilt(ByVal t1 As Double, ByVal t2 As Double) As Double

        Dim t As Double
        Dim t21 As Double = (-1 * t1 + Sqrt(t1 ^ 2 - 4 * t2)) / 2
        Dim t22 As Double = (-1 * t1 - Sqrt(t1 ^ 2 - 4 * t2)) / 2
        If -1 <= t21 And t21 <= 1 Then
            t = ArcSin(t21)
            MsgBox("Press the corresponding key when a vehicle enters and leaves the proposed study stretch", MsgBoxStyle.MsgBoxSetForeground, "Speed Extractor")
            PictureBox1.Enabled = False
        ElseIf -1 <= t22 And t22 <= 1 Then
            t = ArcSin(t22)
            MsgBox("Press the corresponding key when a vehicle enters and leaves the proposed study stretch", MsgBoxStyle.MsgBoxSetForeground, "Speed Extractor")
            PictureBox1.Enabled = False

        Else
            t = 0
            MsgBox("Impossible to calculate camera parameters with the given values.Please click all the coordinates again and enter the values of the rectangle", MsgBoxStyle.Critical, "Error")
            dynArray.Clear()


        End If
        Return t

    End Function
    ''' <summary>
    ''' At X = 1 the division gives +Infinity and Atan returns π/2, and at -1 it returns -π/2, so
    ''' the whole range that tilt accepts is handled.
    ''' </summary>
    Function ArcSin(ByVal X As Double) As Double

        Return Atan(X / Sqrt(-X * X + 1))

    End Function

#Region "Functions for camPar Function"


    ''' <summary>
    ''' U and V rotate a calibration point's image coordinates by swngAngle; num1 and den1 do the
    ''' same for any point.
    ''' </summary>
    Function U(ByVal index As Integer) As Double
        Return ptX(index) * Sin(swngAngle) + ptY(index) * Cos(swngAngle)
    End Function


    Function V(ByVal index As Integer) As Double
        Return ptX(index) * Cos(swngAngle) - ptY(index) * Sin(swngAngle)
    End Function

#End Region

#Region "Camera Parameter functions and Coordinates calculation"


    ''' <summary>
    ''' Maps an image point to ground coordinates with the solved camera values; the shared
    ''' denominator is zero when num1 equals minus focalLength·Tan(tiltAngle).
    ''' </summary>
    Function realX(ByVal x As Integer, ByVal y As Integer) As Double

        Return -1 * (camHeight * Cos(panAngle) / (Cos(tiltAngle) * Sin(tiltAngle))) * _
                   ((num1(x, y) * Tan(panAngle) + den1(x, y) * Sin(tiltAngle)) / _
                   (num1(x, y) + focalLength * Tan(tiltAngle)))

    End Function


    Function realY(ByVal x As Integer, ByVal y As Integer) As Double

        Return -1 * (camHeight * Cos(panAngle) / (Cos(tiltAngle) * Sin(tiltAngle))) * ((den1(x, y) * Sin(tiltAngle) * Tan(panAngle) - num1(x, y)) / _
                   (num1(x, y) + focalLength * Tan(tiltAngle)))
    End Function

#End Region


#Region "Some functions useful for calibration parameters"

    Public Function num1(ByVal x As Integer, ByVal y As Integer) As Double

        Return x * Sin(swngAngle) + y * Cos(swngAngle)
    End Function

    Public Function den1(ByVal x As Integer, ByVal y As Integer) As Double

        Return x * Cos(swngAngle) - y * Sin(swngAngle)
    End Function

    ''' <summary>
    ''' Equals Cos(tiltAngle)·num1(x, y) + focalLength·Sin(tiltAngle).
    ''' </summary>
    Public Function den2(ByVal x As Integer, ByVal y As Integer) As Double
        Return x * Cos(tiltAngle) * Sin(swngAngle) + y * Cos(swngAngle) * Cos(tiltAngle) + focalLength * Sin(tiltAngle)
    End Function


    ''' <summary>
    ''' Difference Q minus P along one axis; the swing formula calls it and beta with pairs of
    ''' calibration points.
    ''' </summary>
    Public Function alpha(ByVal Px As Integer, ByVal Qx As Integer) As Double

        Return Qx - Px
    End Function


    Public Function beta(ByVal Py As Integer, ByVal Qy As Integer) As Double
        Return Qy - Py
    End Function


    ''' <summary>
    ''' Cross product of the two points as vectors from the image origin; for (2,1) and (1,3) it is
    ''' 2·3 − 1·1 = 5, and swapping the points gives -5.
    ''' </summary>
    Public Function chi(ByVal Px As Integer, ByVal Py As Integer, ByVal Qx As Integer, ByVal Qy As Integer) As Double
        Return Px * Qy - Qx * Py

    End Function

#End Region

End Class
