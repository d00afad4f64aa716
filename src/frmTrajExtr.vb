' Lets a user step through a traffic video, calibrate the camera from four clicked corners of a
' ground rectangle of known size, and click vehicles step by step to record their image positions,
' which are exported as ground coordinates. Every click becomes a strData row in dynArray: the
' first four rows are the calibration corners, and later rows are vehicle positions.
' PictureBox1_Click drives the flow: three corner clicks, then a fourth that prompts for length
' and breadth and runs camPar, then vehicle clicks that advance the video by the step in FrameRate
' through colorPctBx. camPar fills the calibration fields that realX and realY read, and export
' calls it again before writing. On closing, the rows, step and rectangle size are kept in a cfg
' file next to the video, and they are reloaded when the same video is opened.
Imports Emgu
Imports Emgu.CV.Structure
Public Class frmTrajExtr
#Region "Declarations - Public and private variables"
    Dim capturez As Emgu.CV.Capture
    ''' <summary>
    ''' Starts as the video's frames per second, but once accuracy runs it holds the step in frames
    ''' taken by Next and Prev; the cfg file stores this step.
    ''' </summary>
    Dim FrameRate As Integer
    Dim TotFrames As Integer
    Dim frameNum As Integer
    Dim vidTime As Integer
    ''' <summary>
    ''' Number given to the next vehicle clicked; it rises when a track is saved, and a reloaded cfg
    ''' sets it one above the last stored row's number.
    ''' </summary>
    Dim vehNo As Integer = 1
    ''' <summary>
    ''' One click. ToString gives the comma-separated line written to the cfg file and split again
    ''' by colorPctBx and camPar, so field 1 is the frame and fields 4 and 5 are the pixel position.
    ''' </summary>
    Public Structure strData
        Public vehNo As Integer
        Public frameNum As Integer
        Public vidTime As Double
        Public vehType As String
        Public x As Integer
        Public y As Integer

        ''' <summary>
        ''' vidTime is written with the invariant culture so its decimal point is '.', which Val
        ''' reads back whatever the system culture is.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return vehNo & "," & frameNum & "," & vidTime.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vehType & "," & x & "," & y
        End Function
        ''' <summary>
        ''' Same layout as ToString but with x and y replaced by ground coordinates; realX and realY
        ''' are reached through the form's default instance, so they use that instance's calibration
        ''' fields.
        ''' </summary>
        Public Function realvalues() As String
            Return vehNo & "," & frameNum & "," & vidTime.ToString(Globalization.CultureInfo.InvariantCulture) & "," & vehType & "," & frmTrajExtr.realX(x, y).ToString(Globalization.CultureInfo.InvariantCulture) & "," & frmTrajExtr.realY(x, y).ToString(Globalization.CultureInfo.InvariantCulture)
        End Function
    End Structure
    ''' <summary>
    ''' Holds strData rows in click order; indices 0 to 3 are the calibration corners and everything
    ''' after them is vehicle data.
    ''' </summary>
    Dim dynArray As New ArrayList
    ' Calibration parameters
    Private swngAngle As Double
    Private panAngle As Double
    Private tiltAngle As Double
    Private focalLength As Double
    ''' <summary>
    ''' Scaled by the entered breadth, so it and the exported coordinates share the units of the
    ''' entered sides.
    ''' </summary>
    Private camHeight As Double
    'Points entered for calibration
    Private ptX(3) As Integer
    ''' <summary>
    ''' With an upper bound of 3, ptX and ptY each hold the four corners that U and V rotate.
    ''' </summary>
    Private ptY(3) As Integer

    'rectangle dimensions
    Private length As Double
    Private breadth As Double
    Private strm As IO.StreamReader
    ''' <summary>
    ''' Export path, set by SaveFileDialog1_FileOk before cmdExport_Click uses it.
    ''' </summary>
    Private FileName As String
    Private FileOpen As String
#End Region

    Private Sub frmTrajExtr_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Nothing is written until all four corners exist, so an unfinished calibration leaves any
        ' earlier cfg file untouched.
        If dynArray.Count >= 4 Then
            Dim configFile As IO.FileStream

            If FileOpen <> "" Then
                'Saving the Camera properties
                FileOpen = FileOpen.Remove(FileOpen.Length - 3)
                ' Dropping the last three characters swaps the extension, e.g. 'clip.avi' becomes
                ' 'clip.' and the file is 'clip.cfg'; the old file is deleted and recreated so the
                ' append below writes into an empty file.
                If IO.File.Exists(FileOpen & "cfg") Then
                    IO.File.Delete(FileOpen & "cfg")
                End If
                configFile = IO.File.Create(FileOpen & "cfg")
                configFile.Close()

                Dim data As New System.Text.StringBuilder
                Dim s As Object
                For Each s In dynArray

                    data.Append(s.ToString & vbCrLf)

                Next
                'Also, save frame rate and length breadth in cfg file
                data.Append(FrameRate & vbCrLf & length & vbCrLf & breadth)
                ' Resulting layout: one line per row, then the step, length and breadth lines,
                ' then a trailing line break, which the loader counts back from.
                IO.File.AppendAllText((FileOpen & "cfg"), data.ToString & vbCrLf)
                'end of saving code
            End If        'filename check loop
        End If

        frmMain.Show()
    End Sub

    Private Sub frmTrajExtr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview, set on load, lets these shortcuts reach the form while a control has focus;
        ' command keys check Enabled first, so the keyboard follows the same locking as the
        ' buttons.
        Select Case e.KeyCode

            Case Keys.A
                lstVehType.Text = "Auto"
            Case Keys.B
                lstVehType.Text = "Bike"
            Case Keys.C
                lstVehType.Text = "Car"
            Case Keys.H
                lstVehType.Text = "Heavy"
            Case Keys.D
                If cmdDel.Enabled Then cmdDel_Click(sender, e)
            Case Keys.N
                If cmdNext.Enabled Then cmdNext_Click(sender, e)
            Case Keys.P
                If cmdPrev.Enabled Then cmdPrev_Click(sender, e)
            Case Keys.S
                If cmdSave.Enabled Then cmdSave_Click(sender, e)
            Case Keys.G
                If cmdGoTo.Enabled Then cmdGoTo_Click(sender, e)
            Case Keys.L
                lstVehType.Text = "LCV"
            Case Keys.M
                lstVehType.Text = "Multi Axle"
            Case Keys.U
                lstVehType.Text = "Bus"

        End Select
    End Sub

    Private Sub frmTrajExtr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Every command stays disabled until a video is opened, and clicks on the picture are
        ' ignored until then.
        cmdDel.Enabled = False
        cmdGoTo.Enabled = False
        cmdNext.Enabled = False
        cmdPrev.Enabled = False
        cmdSave.Enabled = False
        cmdExport.Enabled = False
        PictureBox1.Enabled = False
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Refreshes frameNum and vidTime from the capture's current position, so rows recorded after a
    ''' seek use the frame shown; the time box shows seconds, e.g. 2040 ms shows as 2.04.
    ''' </summary>
    Private Sub txtBoxes()
        frameNum = Math.Round(capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES))
        txtFrameNo.Text = frameNum

        vidTime = Math.Round(capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_MSEC))
        txtTime.Text = vidTime / 1000

        txtVehNo.Text = vehNo
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk

        FileOpen = OpenFileDialog1.FileName
        Dim configFile As IO.StreamReader
        ' Same extension swap as on closing, so 'clip.avi' looks for 'clip.cfg'.
        Dim configFilename As String = FileOpen.Remove(FileOpen.Length - 3)


        Try

            capturez = New Emgu.CV.Capture(OpenFileDialog1.FileName)
            capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES, 1)
            Dim imgz As Emgu.CV.Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame

            PictureBox1.Image = (imgz.ToBitmap)

            ' FrameRate holds the frame rate here; accuracy or the cfg file turn it into a step
            ' below.
            FrameRate = Math.Round(capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_FPS))

            frameNum = Math.Round(capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES))
            TotFrames = Math.Round(capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_COUNT))

            txtTotFrames.Text = TotFrames

            txtBoxes()

            If IO.File.Exists(configFilename & "cfg") Then
                configFile = New IO.StreamReader(configFilename & "cfg")

                Dim line As String = configFile.ReadToEnd
                configFile.Close()
                Dim lines As String() = Split(line, vbCrLf)

                ' The saved file ends in step, length, breadth and an empty piece after the last
                ' line break, so the rows are indices 0 to Length - 5; e.g. five rows split into
                ' nine pieces: rows 0 to 4, step 5, length 6, breadth 7.
                For lineIndex As Integer = 0 To lines.Length - 5

                    Dim fields As String() = Split(lines(lineIndex), ",")
                    Dim row As strData

                    row.vehNo = Val(fields(0))
                    row.frameNum = Val(fields(1))
                    row.vidTime = Val(fields(2))
                    row.vehType = fields(3)
                    row.x = Val(fields(4))
                    row.y = Val(fields(5))
                    dynArray.Add(row)


                    ' Ends one above the last row's vehicle number so new tracks do not reuse a
                    ' saved number.
                    txtVehNo.Text = Val(fields(0)) + 1
                    vehNo = txtVehNo.Text

                Next

                ' A stored step of 0 sends the user back to the accuracy prompt, which then
                ' rereads the frame rate from the video because FrameRate is 0.
                FrameRate = Val(lines(lines.Length - 4))  ' last value is frame rate
                If FrameRate = 0 Then
                    accuracy()
                End If
                length = Val(lines(lines.Length - 3))
                breadth = Val(lines(lines.Length - 2))

                ' The calibration fields are not restored here; export recomputes them from the
                ' first four rows through camPar.
                cmdGoTo.Enabled = True
                cmdNext.Enabled = True
                cmdPrev.Enabled = True
                cmdExport.Enabled = True
                PictureBox1.Enabled = True

                lstVehType.Enabled = True
                MsgBox("Video calibration completed using earlier calibration pattern. Continue clicking the vehicles")
            Else

                'Calculating frame
                accuracy()
                ' accuracy has already turned FrameRate into a step before navigation is enabled;
                ' lstVehType stays disabled until the fourth corner is clicked.
                MessageBox.Show("Click the 4 calibration points on the image", "Calibration")

                cmdGoTo.Enabled = True
                cmdNext.Enabled = True
                cmdPrev.Enabled = True

                PictureBox1.Enabled = True
                lstVehType.Enabled = False
                cmdExport.Enabled = True
            End If

            ' Opening is disabled once a capture succeeds, so each form works on one video.
            cmdOpen.Enabled = False

        Catch ex As Exception
            ' Any exception in the block, including a malformed cfg row, ends here with the same
            ' message.
            MessageBox.Show("File format not supported")
            OpenFileDialog1.Reset()
        End Try


    End Sub
    ''' <summary>
    ''' Turns the seconds wanted between sampled frames into a frame step: e.g. 0.2 s at 25 fps
    ''' gives 200 * 25 / 1000 = 5, so Next and Prev move 5 frames; the value is rounded when stored
    ''' in the Integer FrameRate.
    ''' </summary>
    Private Sub accuracy()
        Dim accuracyMs As Double
        Try

            accuracyMs = InputBox("Enter the accuracy required (in seconds) :", "Accuracy") * 1000

        Catch ex As Exception

            MsgBox("The entered value may not be matching with the frame rate of the video or you did not enter a valid number", MsgBoxStyle.Critical, "Error")
        End Try


        ' A zero FrameRate, as after loading a cfg with a zero step, is refilled from the video's
        ' frame rate before scaling.
        If FrameRate = 0 Then
            FrameRate = capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_FPS)
        End If
        FrameRate = accuracyMs * FrameRate / 1000
    End Sub
    ''' <summary>
    ''' Appends one row for the current click, taking frame number and time from the latest txtBoxes
    ''' refresh and the type from lstVehType; the position is in PictureBox1 client pixels, the same
    ''' space where colorPctBx draws the markers.
    ''' </summary>
    Private Sub xy()
        Dim data As strData

        data.frameNum = frameNum
        data.vehNo = vehNo
        data.vidTime = txtTime.Text
        data.vehType = lstVehType.Text

        data.x = PictureBox1.PointToClient(Windows.Forms.Control.MousePosition).X
        ' MousePosition is in screen coordinates, so it is turned into PictureBox1's own.
        data.y = PictureBox1.PointToClient(Windows.Forms.Control.MousePosition).Y

        dynArray.Add(data)
    End Sub
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        'Calculate the real world values according to MATLAB program for fixed podium


        If dynArray.Count <= 2 Then

            ' Rows 0 to 2 are the first three corners; redrawing the same frame shows the new
            ' marker and the sides drawn so far.
            xy()
            cmdDel.Enabled = True

            colorPctBx(txtFrameNo.Text, 0, 0)

        ElseIf dynArray.Count = 3 Then
            ' Fourth corner: closes the rectangle, then the real side lengths are asked for and
            ' camPar computes the camera parameters.
            xy()
            lstVehType.Enabled = True

            colorPctBx(txtFrameNo.Text, 0, 0)
            Try
                Dim lb As String = InputBox("Enter the length and width of the proposed rectangle in 'L,B' ordered pair format", "Length and Breadth")

                ' Input such as '10,3.5' gives length 10 and breadth 3.5; a missing or non-numeric
                ' part throws and keeps the earlier values.
                Dim sides As Array = Split(lb, ",")
                length = sides(0)
                breadth = sides(1)
            Catch ex As Exception
                MsgBox("You did not enter the values in the specified format", MsgBoxStyle.Exclamation, "Error")
            End Try
            ' If tilt finds no valid solution inside camPar, dynArray is cleared and clicking
            ' restarts at the first corner.
            camPar(dynArray, length, breadth)

        Else


            ' A type is required because it is written into every vehicle row.
            If lstVehType.Text = "" Then

                MsgBox("Enter Vehicle Type", MsgBoxStyle.Critical, "Error")
                Exit Sub
            End If

            xy()
            ' Each vehicle click advances one step, and navigation stays locked until Save, so one
            ' track is clicked over consecutive steps.
            cmdNext_Click(PictureBox1, e)

            cmdNext.Enabled = False
            cmdPrev.Enabled = False
            cmdGoTo.Enabled = False
            cmdSave.Enabled = True
            cmdDel.Enabled = True
            lstVehType.Enabled = False
            cmdSave.Enabled = True

        End If

    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' Passes the frame number expected after the step so colorPctBx marks that frame's rows;
        ' txtFrameNo.Text is converted to a number before FrameRate is added.
        colorPctBx(txtFrameNo.Text + FrameRate, 1, 0)
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        ' A result below 0, e.g. frame 10 with a step of 15, makes colorPctBx redraw without
        ' seeking.
        colorPctBx(txtFrameNo.Text - FrameRate, 0, 0)

    End Sub

    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click

        OpenFileDialog1.ShowDialog()

    End Sub



    ''' <summary>
    ''' Ends the current vehicle's track: later clicks get a new vehicle number and navigation is
    ''' unlocked.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        txtVehNo.Text = vehNo + 1
        vehNo = vehNo + 1
        cmdNext.Enabled = True
        cmdPrev.Enabled = True
        cmdGoTo.Enabled = True
        cmdDel.Enabled = False
        lstVehType.Enabled = True
        cmdSave.Enabled = False

    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        FileName = SaveFileDialog1.FileName
    End Sub

    ''' <summary>
    ''' Steps back and drops the newest row, undoing a vehicle click together with the advance it
    ''' caused; with no rows left the button is disabled.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        cmdPrev_Click(sender, e)

        Dim count As Integer
        count = dynArray.Count
        If count > 0 Then
            dynArray.RemoveAt(count - 1)
        End If
        If dynArray.Count = 0 Then
            cmdDel.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Seeks and redraws: isNxt 0 steps back, 1 steps forward and 2 seeks by time, while
    ''' clrframeNum picks which stored rows get markers. A seek happens only when all four corners
    ''' exist and clrframeNum is not negative; otherwise the current frame is redrawn, and with no
    ''' rows a message is shown.
    ''' </summary>
    Private Sub colorPctBx(ByVal clrframeNum As Integer, ByVal isNxt As Integer, ByVal time As Double)


        If clrframeNum >= 0 And dynArray.Count > 3 Then

            If isNxt = 0 Then 'for going prev
                'ensures prev doesn't go below frame1
                If capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES) = FrameRate Then
                    ' At a position equal to one step, going back lands on frame 1, not 0, and
                    ' Prev is disabled.
                    capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES, 1)
                    cmdPrev.Enabled = False
                Else
                    capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES, capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES) - FrameRate)

                End If

            ElseIf isNxt = 1 Then 'for going next
                ' From frame 1 the jump is FrameRate - 1, so with a step of 15 the positions run
                ' 1, 15, 30, 45 on multiples of the step, and Prev from 15 returns to 1.
                If capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES) = 1 Then
                    capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES, capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES) + FrameRate - 1)

                Else
                    capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES, capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES) + FrameRate)
                    cmdPrev.Enabled = True
                End If
            ElseIf isNxt = 2 Then ' for seeking

                If time = 0 Then

                    ' A seek to 0 seconds goes to frame 1, where the video opens.
                    capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_FRAMES, 1)
                Else

                    ' Other times seek by milliseconds, e.g. 4.5 s becomes 4500.
                    capturez.SetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_POS_MSEC, time * 1000)
                End If
            End If

            Dim imgz As Emgu.CV.Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame
            ' Every redraw scales the frame to 1280 by 720 before markers are placed at the stored
            ' click positions.
            Dim resizedImg As CV.Image(Of Bgr, Byte) = imgz.Resize(1280, 720, CV.CvEnum.INTER.CV_INTER_CUBIC)

            Dim imgBoxz As New Bitmap(resizedImg.ToBitmap)

            Dim sbz As String
            Dim stringz As Array

            For Each s As Object In dynArray

                sbz = s.ToString
                stringz = Split(sbz, ",")
                ' Only clicks stored for the target frame are marked. The marker is a 4 by 6 pixel
                ' block ending at the click, cut at the bitmap's edges.
                If Val(stringz(1)) = clrframeNum Then
                    Dim x_locz As Double = Math.Max(Val(stringz(4)) - 3, 0)
                    Dim xlimz As Double = Val(stringz(4))
                    Dim y_locz As Double
                    Dim ylimz As Double
                    For x_locz = x_locz To xlimz

                        y_locz = Math.Max(Val(stringz(5)) - 5, 0)
                        ylimz = Val(stringz(5))
                        For y_locz = y_locz To ylimz

                            imgBoxz.SetPixel(x_locz, y_locz, Color.GreenYellow)
                        Next
                    Next
                End If

            Next
            ' The calibration rectangle is drawn on every redraw, so it stays visible while
            ' stepping through vehicles.
            imgBoxz = CalRectangle(imgBoxz)

            PictureBox1.Image = imgBoxz
            txtBoxes()

        ElseIf dynArray.Count > 0 Then

            ' Before calibration is complete the frame is taken at the current position with no
            ' seek.
            Dim imgz As Emgu.CV.Image(Of Bgr, Byte) = capturez.RetrieveBgrFrame
            Dim resizedImg As CV.Image(Of Bgr, Byte) = imgz.Resize(1280, 720, CV.CvEnum.INTER.CV_INTER_CUBIC)

            Dim imgBoxz As New Bitmap(resizedImg.ToBitmap)

            Dim sbz As String
            Dim stringz As Array

            For Each s As Object In dynArray

                sbz = s.ToString
                stringz = Split(sbz, ",")
                If Val(stringz(1)) = clrframeNum Then
                    Dim x_locz As Double = Math.Max(Val(stringz(4)) - 3, 0)
                    Dim xlimz As Double = Val(stringz(4))
                    Dim y_locz As Double
                    Dim ylimz As Double
                    For x_locz = x_locz To xlimz

                        y_locz = Math.Max(Val(stringz(5)) - 5, 0)
                        ylimz = Val(stringz(5))
                        For y_locz = y_locz To ylimz

                            imgBoxz.SetPixel(x_locz, y_locz, Color.GreenYellow)
                        Next
                    Next
                End If

            Next

            ' A single corner has no side to draw.
            If dynArray.Count > 1 Then
                imgBoxz = CalRectangle(imgBoxz)
            End If

            PictureBox1.Image = imgBoxz
            txtBoxes()
        Else
            MessageBox.Show("End of frames")
        End If

    End Sub
    ''' <summary>
    ''' Draws sides from the first up to four rows onto pic and returns that same bitmap. Sides join
    ''' 0–1, 0–2, 2–3 and 1–3, so the rectangle closes when 0 and 3 are opposite corners, e.g.
    ''' top-left, top-right, bottom-left, bottom-right; two rows draw one side, three draw two.
    ''' </summary>
    Private Function CalRectangle(ByVal pic As Bitmap) As Bitmap
        Dim X(3), Y(3) As Integer
        Dim loopLimit As Integer
        If dynArray.Count < 4 Then
            loopLimit = dynArray.Count - 1
        Else
            loopLimit = 3
        End If

        For idx = 0 To loopLimit
            Dim data As strData = dynArray.Item(idx)
            X(idx) = data.x
            Y(idx) = data.y

        Next

        Dim myGraphics As Graphics = Graphics.FromImage(pic)
        Dim myPen As New System.Drawing.Pen(Brushes.OrangeRed)
        If loopLimit >= 1 Then 'means p1 and p2
            myGraphics.DrawLine(myPen, X(0), Y(0), X(1), Y(1))

        End If
        If loopLimit >= 2 Then 'means p3
            myGraphics.DrawLine(myPen, X(0), Y(0), X(2), Y(2))

        End If
        If loopLimit >= 3 Then 'means p4
            myGraphics.DrawLine(myPen, X(2), Y(2), X(3), Y(3))
            myGraphics.DrawLine(myPen, X(1), Y(1), X(3), Y(3))
        End If
        myPen.Dispose()
        myGraphics.Dispose()

        Return pic
    End Function

    ''' <summary>
    ''' Rejects times past the end by comparing time times frame rate with the frame count; e.g. 4 s
    ''' at 25 fps gives frame 100, which also selects the rows marked after the seek.
    ''' </summary>
    Private Sub cmdGoTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGoTo.Click
        Dim time As Double
        Try
            ' Converting non-numeric input to Double throws, which cancels the seek.
            time = InputBox("Enter the seek time of video in Seconds", "Time")
        Catch ex As Exception
            MsgBox("You did not enter a valid number", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End Try
        If time * capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_FPS) > capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_COUNT) Then
            MsgBox("Entered value greater than the length of video", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        Dim offset As Integer = time * capturez.GetCaptureProperty(Emgu.CV.CvEnum.CAP_PROP.CV_CAP_PROP_FPS)

        colorPctBx(offset, 2, time)


    End Sub

    ''' <summary>
    ''' Writes vehicle rows in ground coordinates as comma-separated text. The calibration is
    ''' recomputed first from the four corner rows and the stored length and breadth, so export also
    ''' works after a reload from cfg.
    ''' </summary>
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click

        Dim exportFile As IO.FileStream
        If dynArray.Count > 3 Then
            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub

            camPar(dynArray, length, breadth)

            Try
                ' Create then close empties any existing file, so the append writes a fresh header
                ' and rows.
                exportFile = IO.File.Create(FileName)
                exportFile.Close()
                Dim data As New System.Text.StringBuilder
                Dim s As Object
                ' The first four entries are the calibration corners, not vehicles.
                For Each s In dynArray.GetRange(4, dynArray.Count - 4)

                    data.Append(s.realvalues & vbCrLf)

                Next

                IO.File.AppendAllText((FileName), "Vehicle No., Frame No, Time (s), Vehicle Type,  X (m), Y (m)" & vbCrLf & data.ToString)


                ' Opens the finished file in the desktop's default application through xdg-open.
                Process.Start("xdg-open", FileName)


            Catch
                MsgBox("Cannot create the required filename")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Derives swing, tilt, focal length, pan and camera height from the four corner rows of
    ''' dynArray and the real side lengths. Order matters: ptX and ptY are filled first, then
    ''' swngAngle because U and V rotate by it, then tilt, then focal length from tilt, pan from
    ''' focal length, and height from all of them.
    ''' </summary>
    Public Sub camPar(ByVal values As ArrayList, ByVal lengthcam As Double, ByVal breadthcam As Double)

        Dim arrayVar As Array
        Dim focalTanTilt, tiltLinear, tiltConstant, ratioNum, ratioDen As Double
        Dim ptNum As Integer = 0
        For Each s In dynArray
            If ptNum = 4 Then
                Exit For
            End If
            Dim sz As String = s.ToString

            arrayVar = Split(sz, ",")
            ptX(ptNum) = Val(arrayVar(4))
            ptY(ptNum) = Val(arrayVar(5))

            ptNum = ptNum + 1
        Next

        ' Closed form for the swing angle built from corner coordinate differences (alpha, beta)
        ' and cross products (chi); Atan keeps it between -pi/2 and pi/2.
        swngAngle = Math.Atan((beta(ptY(1), ptY(3)) * beta(ptY(2), ptY(3)) * alpha(ptX(0), ptX(2)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) - beta(ptY(0), ptY(2)) * beta(ptY(2), ptY(3)) * alpha(ptX(1), ptX(3)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) + beta(ptY(0), ptY(1)) * beta(ptY(1), ptY(3)) * alpha(ptX(2), ptX(3)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) - beta(ptY(1), ptY(3)) * beta(ptY(2), ptY(3)) * alpha(ptX(0), ptX(1)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) + beta(ptY(0), ptY(2)) * beta(ptY(2), ptY(3)) * alpha(ptX(0), ptX(1)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) - beta(ptY(0), ptY(1)) * beta(ptY(0), ptY(2)) * alpha(ptX(2), ptX(3)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) + beta(ptY(0), ptY(1)) * beta(ptY(0), ptY(2)) * alpha(ptX(1), ptX(3)) * chi(ptX(2), ptY(2), ptX(3), ptY(3)) - beta(ptY(0), ptY(1)) * beta(ptY(1), ptY(3)) * alpha(ptX(0), ptX(2)) * chi(ptX(2), ptY(2), ptX(3), ptY(3))) / (alpha(ptX(1), ptX(3)) * alpha(ptX(2), ptX(3)) * beta(ptY(0), ptY(2)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) - alpha(ptX(0), ptX(2)) * alpha(ptX(2), ptX(3)) * beta(ptY(1), ptY(3)) * chi(ptX(0), ptY(0), ptX(1), ptY(1)) + alpha(ptX(0), ptX(1)) * alpha(ptX(1), ptX(3)) * beta(ptY(2), ptY(3)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) - alpha(ptX(1), ptX(3)) * alpha(ptX(2), ptX(3)) * beta(ptY(0), ptY(1)) * chi(ptX(0), ptY(0), ptX(2), ptY(2)) + alpha(ptX(0), ptX(2)) * alpha(ptX(2), ptX(3)) * beta(ptY(0), ptY(1)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) - alpha(ptX(0), ptX(1)) * alpha(ptX(0), ptX(2)) * beta(ptY(2), ptY(3)) * chi(ptX(1), ptY(1), ptX(3), ptY(3)) + alpha(ptX(0), ptX(1)) * alpha(ptX(0), ptX(2)) * beta(ptY(1), ptY(3)) * chi(ptX(2), ptY(2), ptX(3), ptY(3)) - alpha(ptX(0), ptX(1)) * alpha(ptX(1), ptX(3)) * beta(ptY(0), ptY(2)) * chi(ptX(2), ptY(2), ptX(3), ptY(3))))
        ' Negated U coordinate where the line through corners 0 and 1 meets the line through
        ' corners 2 and 3 in the rotated U, V frame; it stands for focal length times tan(tilt),
        ' and focalLength later divides tan(tilt) back out.
        focalTanTilt = -(((V(0) * U(1) - V(1) * U(0)) * (U(2) - U(3)) - (V(2) * U(3) - V(3) * U(2)) * (U(0) - U(1))) / ((V(0) - V(1)) * (U(2) - U(3)) - (V(2) - V(3)) * (U(0) - U(1))))
        ratioNum = ((U(0) - U(1)) * focalTanTilt / (V(0) * U(1) - V(1) * U(0) + (V(0) - V(1)) * focalTanTilt))
        tiltLinear = (U(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - U(2) * (U(0) + focalTanTilt) * (U(1) + focalTanTilt)) / ratioNum - (V(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - V(2) * (U(0) + focalTanTilt) * (U(1) + focalTanTilt))
        tiltConstant = (U(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - U(1) * (U(0) + focalTanTilt) * (U(2) + focalTanTilt))
        ratioDen = (V(0) * (U(1) + focalTanTilt) * (U(2) + focalTanTilt) - V(1) * (U(0) + focalTanTilt) * (U(2) + focalTanTilt))
        ' The side ratio enters only here, e.g. a 10 by 5 rectangle doubles the linear term;
        ' breadth alone sets the scale through camHeight.
        tiltLinear = lengthcam / breadthcam * tiltLinear * (ratioNum / ratioDen)
        tiltConstant = tiltConstant * (ratioNum / ratioDen)
        ' tilt solves s^2 + tiltLinear * s + tiltConstant = 0 for the sine of the tilt angle.
        tiltAngle = tilt(tiltLinear, tiltConstant)
        focalLength = focalTanTilt / Math.Tan(tiltAngle)
        panAngle = Math.Atan((U(0) - U(1)) * focalLength * Math.Tan(tiltAngle) / (Math.Sin(tiltAngle) * (V(0) * U(1) - V(1) * U(0) + (V(0) - V(1)) * focalLength * Math.Tan(tiltAngle))))
        'Real world translation
        'phi,yaw , focallength, camheight, gradient of ground take as 0(zero)
        camHeight = breadthcam * Math.Cos(tiltAngle) * Math.Sin(tiltAngle) / Math.Cos(panAngle) / ((Math.Sin(tiltAngle) * Math.Tan(panAngle) * V(2) - U(2)) / (U(2) + focalLength * Math.Tan(tiltAngle)) - (Math.Sin(tiltAngle) * Math.Tan(panAngle) * V(0) - U(0)) / (U(0) + focalLength * Math.Tan(tiltAngle)))

        'converting negative camera height to positive
        If camHeight <= 0 Then
            ' Negating the height and adding pi to the pan leaves camHeight * cos(panAngle) and
            ' tan(panAngle) unchanged, so realX and realY return the same coordinates.
            camHeight = -camHeight
            panAngle = Math.PI + panAngle
        End If


    End Sub
    ''' <summary>
    ''' Takes the roots of s^2 + t1 s + t2 = 0, tries the + root first, and returns the arcsine of
    ''' the first root inside [-1, 1]; e.g. t1 = -1, t2 = 0.21 gives roots 0.7 and 0.3, so
    ''' asin(0.7). A negative discriminant makes Sqrt return NaN, both range tests fail, and the
    ''' else branch returns 0 and clears every stored row.
    ''' </summary>
    Public Function tilt(ByVal t1 As Double, ByVal t2 As Double) As Double
        Dim Xsin1 As Double = (-1 * t1 + Math.Sqrt(Math.Pow(t1, 2) - 4 * t2)) / 2
        Dim Xsin2 As Double = (-1 * t1 - Math.Sqrt(Math.Pow(t1, 2) - 4 * t2)) / 2
        Dim FunSin As Double
        'since tilt angle is between -90 to 90 and sin ranges between -1 to 1
        'so -1<= X <= 1

        If -1 <= Xsin1 And Xsin1 <= 1 Then
            FunSin = ArcSin(Xsin1)
            MsgBox("Click on the vehicles to be tracked to obtain their real world coordinates", MsgBoxStyle.MsgBoxSetForeground, "Traffic Data Analysis")
        ElseIf -1 <= Xsin2 And Xsin2 <= 1 Then
            FunSin = ArcSin(Xsin2)
            MsgBox("Click on the vehicles to be tracked to obtain their real world coordinates", MsgBoxStyle.MsgBoxSetForeground, "Traffic Data Analysis")
        Else
            FunSin = 0
            MsgBox("Impossible to calculate camera parameters with the given values.Please click all the coordinates again and enter the values of the rectangle", MsgBoxStyle.Critical, "Error")
            dynArray.Clear()


        End If



        Return FunSin
    End Function
    ''' <summary>
    ''' Arcsine as atan(x / sqrt(1 - x^2)); e.g. 0.5 gives atan(0.577) = pi/6. At exactly 1 or -1
    ''' the division yields an infinity and Atan returns pi/2 or -pi/2.
    ''' </summary>
    Public Function ArcSin(ByVal X As Double) As Double

        Return Math.Atan(X / Math.Sqrt(-X * X + 1))
    End Function
    ''' <summary>
    ''' U and V rotate the indexed corner by swngAngle and read ptX and ptY, so camPar must fill
    ''' those first.
    ''' </summary>
    Public Function U(ByVal index As Integer) As Double

        Return ptX(index) * Math.Sin(swngAngle) + ptY(index) * Math.Cos(swngAngle)
    End Function
    Public Function V(ByVal index As Integer) As Double
        Return ptX(index) * Math.Cos(swngAngle) - ptY(index) * Math.Sin(swngAngle)
    End Function
    ''' <summary>
    ''' Projects a pixel onto the flat ground plane from the calibration fields; num1 and den1 apply
    ''' the same swing rotation as U and V to any pixel, and the result is in the units of the
    ''' entered sides.
    ''' </summary>
    Public Function realX(ByVal x As Integer, ByVal y As Integer) As Double
        Return -(camHeight * Math.Cos(panAngle) / (Math.Cos(tiltAngle) * Math.Sin(tiltAngle))) * ((num1(x, y) * Math.Tan(panAngle) + den1(x, y) * Math.Sin(tiltAngle)) / (num1(x, y) + focalLength * Math.Tan(tiltAngle)))

    End Function
    Public Function realY(ByVal x As Integer, ByVal y As Integer) As Double
        Return -(camHeight * Math.Cos(panAngle) / (Math.Cos(tiltAngle) * Math.Sin(tiltAngle))) * ((den1(x, y) * Math.Sin(tiltAngle) * Math.Tan(panAngle) - num1(x, y)) / (num1(x, y) + focalLength * Math.Tan(tiltAngle)))
    End Function
    Public Function num1(ByVal x As Integer, ByVal y As Integer) As Double
        Return x * Math.Sin(swngAngle) + y * Math.Cos(swngAngle)

    End Function
    Public Function den1(ByVal x As Integer, ByVal y As Integer) As Double
        Return x * Math.Cos(swngAngle) - y * Math.Sin(swngAngle)

    End Function
    Public Function den2(ByVal x As Integer, ByVal y As Integer) As Double
        Return x * Math.Cos(tiltAngle) * Math.Sin(swngAngle) + y * Math.Cos(swngAngle) * Math.Cos(tiltAngle) + focalLength * Math.Sin(tiltAngle)
    End Function
    'Calibration Functions
    'Swing Angle functions
    Public Function alpha(ByVal Px As Integer, ByVal Qx As Integer) As Double
        ' alpha and beta are the differences Q minus P, in x and in y respectively.
        Return Qx - Px
    End Function
    Public Function beta(ByVal Py As Integer, ByVal Qy As Integer) As Double
        Return Qy - Py
    End Function
    ''' <summary>
    ''' Two-dimensional cross product of P and Q, e.g. P = (1, 2) and Q = (3, 5) give 1 * 5 - 3 * 2
    ''' = -1.
    ''' </summary>
    Public Function chi(ByVal Px As Integer, ByVal Py As Integer, ByVal Qx As Integer, ByVal Qy As Integer) As Double
        Return Px * Qy - Qx * Py
    End Function

End Class
