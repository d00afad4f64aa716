Imports Speed_Extraction

Public Class SpeedTests
    ''' <summary>
    ''' Both texts are compared whole against what the message boxes show, so they must match the
    ''' program's wording exactly.
    ''' </summary>
    Private Const Fitted As String = "Press the corresponding key when a vehicle enters and leaves the proposed study stretch"
    Private Const Impossible As String = "Impossible to calculate camera parameters with the given values.Please click all the coordinates again and enter the values of the rectangle"

    ''' <summary>Shows the Speed Extractor, opens the video, runs body with the messages shown on opening, closes.</summary>
    Private Shared Sub Extracting(ByVal video As String, ByVal body As Action(Of frmspeedextrnew, List(Of String)))
        ' Runs on the UI thread that owns the default frmspeedextrnew, collecting any box shown
        ' while the video opens.
        OnUi(Sub()
                 Dim speed As frmspeedextrnew = Forms.frmspeedextrnew
                 WithForm(speed, Sub() body(speed, Answering(Sub() ChooseFile(speed.OpenFileDialog1, video))))
             End Sub)
    End Sub

    ''' <summary>Calibrates, then vehicle 1 enters as an Auto at 0.04 s and leaves as a Bike at 2 s.</summary>
    Private Shared Sub OneVehicle(ByVal speed As frmspeedextrnew)
        ' Clicks the shared corners and answers the length and breadth prompt with 20 and 10.
        Calibrate(speed.PictureBox1, "20,10")
        ' A at frame 1 (time 0.04) marks the entry. After the seek to frame 50, B marks the exit
        ' and sets the class, so the stored vehicle is a Bike.
        PressKey(speed, Keys.A)
        SeekTo(speed, "2")
        PressKey(speed, Keys.B)
    End Sub

    ''' <summary>A video with no calibration yet asks for the 4 points.</summary>
    <Fact>
    Public Sub OpeningAsksForCalibration()
        Extracting(NewVideo(), Sub(speed, opened)
                                   Assert.Equal({"Click the 4 calibration points on the image"}, opened)
                                   Assert.Equal({"1", "100"}, {speed.txtFrameNo.Text, speed.txtTotFrames.Text})
                                   ' A click at (1, 2) must colour pixel (0, 0), one column left
                                   ' and two rows up, so the mark covers pixels around the click.
                                   ClickAt(speed.PictureBox1, 1, 2)
                                   Assert.True(IsMarked(speed.PictureBox1, 0, 0))
                               End Sub)
    End Sub

    ''' <summary>Four clicks and "L,B" give camera parameters; clicking then stops.</summary>
    <Fact>
    Public Sub CalibratingFitsACamera()
        Extracting(NewVideo(), Sub(speed, opened)
                                   Assert.Equal({Fitted}, Calibrate(speed.PictureBox1, "20,10"))
                                   ' A disabled picture box takes no further calibration clicks.
                                   Assert.False(speed.PictureBox1.Enabled)
                               End Sub)
    End Sub

    <Fact>
    Public Sub CalibrationErrorsClearThePoints()
        Extracting(NewVideo(), Sub(speed, opened)
                                   ' A reply that is not two comma-separated numbers gives the
                                   ' format message and then the same failure as a rectangle that
                                   ' does not fit.
                                   Assert.Equal({"You did not enter the values in the specified format", Impossible}, Calibrate(speed.PictureBox1, "20 by 10"))
                                   ' The corners fit 20 by 10, so swapping the values to 10,20
                                   ' fails with only the failure message.
                                   Assert.Equal({Impossible}, Calibrate(speed.PictureBox1, "10,20"))
                                   ' A clean fit after two failures shows that each failure
                                   ' discarded the clicked points, since four fresh clicks are
                                   ' enough again.
                                   Assert.Equal({Fitted}, Calibrate(speed.PictureBox1, "20,10"))
                               End Sub)
    End Sub

    ''' <summary>Nothing plays before a video; play and pause, slow, fast down to its floor, go to a time.</summary>
    <Fact>
    Public Sub PlaybackControls()
        OnUi(Sub()
                 Dim speed As frmspeedextrnew = Forms.frmspeedextrnew
                 WithForm(speed, Sub()
                                     ' With no video, A and Space show no box, and a Pause click
                                     ' leaves the button on Play.
                                     Assert.Empty(PressKeys(speed, Keys.A, Keys.Space))
                                     speed.cmdPause.PerformClick()
                                     Pump(100)
                                     Assert.Equal("Play", speed.cmdPause.Text)
                                 End Sub)
             End Sub)
        Extracting(NewVideo(), Sub(speed, opened)
                                   PressKey(speed, Keys.S, 4)
                                   PressKey(speed, Keys.Space)
                                   Assert.Equal("Pause", speed.cmdPause.Text)
                                   Pump(700)
                                   PressKey(speed, Keys.Space)
                                   Assert.True(CInt(speed.txtFrameNo.Text) > 1)
                                   Dim messages As List(Of String) = Answering(Sub() PressKey(speed, Keys.F, 9))
                                   Assert.Equal({"Cannot increase the speed. Limit reached"}, messages)
                                   ' Unlike the counting tool, a valid seek here shows no message.
                                   Assert.Empty(SeekTo(speed, "2"))
                                   Assert.Equal({"50", "2"}, {speed.txtFrameNo.Text, speed.txtTime.Text})
                               End Sub)
    End Sub

    <Fact>
    Public Sub PlaybackStopsAtTheLastFrame()
        Extracting(NewVideo(1), Sub(speed, opened)
                                    ' The 25 frames at 32 ms each end well within PlayToTheEnd's
                                    ' 20 s limit.
                                    Assert.Empty(PlayToTheEnd(speed.Timer1, speed.cmdPause))
                                    Assert.Equal("Play", speed.cmdPause.Text)
                                End Sub)
    End Sub

    <Fact>
    Public Sub GoToRefusesTimesThatAreNoWholeNumberOrPastTheEnd()
        Const Refused As String = "Entered value greater than length of video or you did not enter an integer value"
        Extracting(NewVideo(), Sub(speed, opened)
                                   Assert.Equal({Refused}, SeekTo(speed, "two"))
                                   ' "two" is no whole number, and 5 s is past the 4 s video.
                                   Assert.Equal({Refused}, SeekTo(speed, "5"))
                               End Sub)
    End Sub

    ''' <summary>The first class key marks the entry, the second the exit and the class.</summary>
    <Fact>
    Public Sub EntryAndExitKeysStoreAVehicle()
        Dim video As String = NewVideo()
        Extracting(video, Sub(speed, opened)
                              OneVehicle(speed)
                              Assert.Equal("2", speed.txtVehNo.Text)
                          End Sub)
        ' The row holds vehicle number, exit frame, entry time, exit time and class. Frame 50 and
        ' time 2 come from the B press, and 0.04 from the A press.
        Assert.Equal("1,50,0.04,2,Bike" & vbCrLf, SessionFile(video, "cfl"))
    End Sub

    ''' <summary>The CSV's speed is length over the time between entry and exit, on a system with a decimal comma too.</summary>
    <Fact>
    Public Sub ExportDataGivesSpeeds()
        Dim video As String = NewVideo()
        InCulture("de-DE", Sub() Extracting(video, Sub(speed, opened)
                                                       OneVehicle(speed)
                                                       ChooseFile(speed.SaveFileDialog1, IO.Path.ChangeExtension(video, "csv"))
                                                   End Sub))
        ' Speed = 20 / (2 − 0.04) = 20 / 1.96 ≈ 10.2 m/s. CStr formats it on the test thread,
        ' whose culture InCulture leaves alone, so the file must not carry the German decimal
        ' comma.
        Assert.Equal("Veh No, Frame No, Start Time(s), End Time(s), Veh Type, Speed(m/s)" & vbCrLf & "1,50,0.04,2,Bike," & CStr(20 / 1.96) & vbCrLf, SessionFile(video, "csv"))
    End Sub

    ''' <summary>Closing keeps the calibration and vehicles, in the same form on a system with a decimal comma; opening again reloads both.</summary>
    <Fact>
    Public Sub ReopeningResumesTheSession()
        Dim video As String = NewVideo()
        InCulture("de-DE", Sub() Extracting(video, Sub(speed, opened) OneVehicle(speed)))
        ' The file holds the four corner rows, a line holding 0, then the 20 and 10 given when
        ' calibrating. It is read outside InCulture.
        Assert.Equal(CornerRows & "0" & vbCrLf & "20" & vbCrLf & "10" & vbCrLf, SessionFile(video, "cfg"))
        Extracting(video, Sub(speed, opened)
                              ' The saved calibration is reused, so no calibration prompt appears
                              ' and numbering resumes at 2.
                              Assert.Equal({"Video calibration completed using earlier calibration pattern. Continue the speed extraction"}, opened)
                              Assert.Equal("2", speed.txtVehNo.Text)
                              ' The expected entry time of 0.04 shows that the reopened video
                              ' starts at frame 1, not at the last vehicle's frame. The vehicle
                              ' leaves at 3 s, frame 75, as a Car.
                              PressKey(speed, Keys.C)
                              SeekTo(speed, "3")
                              PressKey(speed, Keys.C)
                          End Sub)
        Assert.Equal("1,50,0.04,2,Bike" & vbCrLf & "2,75,0.04,3,Car" & vbCrLf, SessionFile(video, "cfl"))
    End Sub

    <Fact>
    Public Sub AnExistingCalibrationIsUsedAndKept()
        Dim video As String = NewVideo()
        ' The line that calibration writes as 0 holds 5 here, and the length is 30 rather than 20.
        Dim calibration As String = CornerRows & "5" & vbCrLf & "30" & vbCrLf & "10" & vbCrLf
        IO.File.WriteAllText(IO.Path.ChangeExtension(video, "cfg"), calibration)
        Extracting(video, Sub(speed, opened)
                              PressKey(speed, Keys.A)
                              SeekTo(speed, "3")
                              PressKey(speed, Keys.A)
                              ChooseFile(speed.SaveFileDialog1, IO.Path.ChangeExtension(video, "csv"))
                          End Sub)
        ' One vehicle from 0.04 s to 3 s uses the file's length: 30 / 2.96 ≈ 10.1 m/s.
        Assert.EndsWith("1,75,0.04,3,Auto," & CStr(30 / 2.96) & vbCrLf, SessionFile(video, "csv"))
        ' The file must come back unchanged, including its 5.
        Assert.Equal(calibration, SessionFile(video, "cfg"))
    End Sub
End Class
