Imports Speed_Extraction

''' <summary>
''' Exercises the trajectory extraction form through its own UI in xUnit facts: each fact opens a
''' generated video, answers the accuracy prompt, clicks four calibration points with a rectangle
''' size, then presses keys and clicks the picture while reading the frame, vehicle and time boxes.
''' Tracking wraps every fact. It runs on the UI thread, hands the body the messages shown while
''' opening, and closes the form afterwards. Facts that read the cfg or csv session files beside the
''' video do so only after that wrapper returns. Calibrated adds a 0.2 s accuracy and a rectangle
''' that fits.
''' </summary>
Public Class TrajectoryTests
    ''' <summary>
    ''' Message expected once four clicks and "20,10" yield a camera; calibration and export both
    ''' assert it.
    ''' </summary>
    Private Const Fitted As String = "Click on the vehicles to be tracked to obtain their real world coordinates"

    ''' <summary>
    ''' Shows the Trajectory Extractor, opens the video answering the accuracy, runs body with the
    ''' messages shown on opening, closes.
    ''' </summary>
    Private Shared Sub Tracking(ByVal video As String, ByVal accuracy As String(), ByVal body As Action(Of frmTrajExtr, List(Of String)))
        ' Answering feeds the accuracy strings to the prompts raised while ChooseFile opens the
        ' video, and returns the messages shown, which body receives as opened.
        OnUi(Sub()
                 Dim traj As frmTrajExtr = Forms.frmTrajExtr
                 WithForm(traj, Sub() body(traj, Answering(accuracy, Sub() ChooseFile(traj.OpenFileDialog1, video))))
             End Sub)
    End Sub

    ''' <summary>Opens with an accuracy of 0.2 s (a step of 5 frames) and calibrates.</summary>
    Private Shared Sub Calibrated(ByVal video As String, ByVal body As Action(Of frmTrajExtr))
        ' With these videos 0.2 s is 5 frames, so the frame rate is 25 per second; "20,10" is the
        ' rectangle's L and B, which fit the clicked corners.
        Tracking(video, {"0.2"}, Sub(traj, opened)
                                     Calibrate(traj.PictureBox1, "20,10")
                                     body(traj)
                                 End Sub)
    End Sub

    ''' <summary>The accuracy asked on opening becomes the frame step.</summary>
    <Fact>
    Public Sub OpeningAsksTheAccuracyThenTheCalibration()
        ' Accuracy 0.4 s gives a step of 10 frames, so one N from frame 0 lands on 10.
        Tracking(NewVideo(), {"0.4"}, Sub(traj, opened)
                                          Assert.Equal({"Click the 4 calibration points on the image"}, opened)
                                          Calibrate(traj.PictureBox1, "20,10")
                                          PressKey(traj, Keys.N)
                                          Assert.Equal("10", traj.txtFrameNo.Text)
                                      End Sub)
    End Sub

    ''' <summary>Four clicks and "L,B" give camera parameters; points no camera fits are cleared.</summary>
    <Fact>
    Public Sub CalibratingFitsACameraOrClearsThePoints()
        Tracking(NewVideo(), {"0.2"}, Sub(traj, opened)
                                          ' The same four clicks with L and B swapped fit no
                                          ' camera and the points are cleared, which is why the
                                          ' second Calibrate needs four new clicks.
                                          Assert.Equal({"Impossible to calculate camera parameters with the given values.Please click all the coordinates again and enter the values of the rectangle"}, Calibrate(traj.PictureBox1, "10,20"))
                                          Assert.Equal({Fitted}, Calibrate(traj.PictureBox1, "20,10"))
                                      End Sub)
    End Sub

    ''' <summary>A class and a click store the vehicle and step on; each key works only while its button does: Delete, Previous, Next, Go To, Save.</summary>
    <Fact>
    Public Sub TrackingVehicles()
        Dim video As String = NewVideo()
        Calibrated(video, Sub(traj)
                              ' A click before any class key only asks for the type; C below picks
                              ' Car before the clicks that are stored.
                              Assert.Equal({"Enter Vehicle Type"}, Answering(Sub() ClickAt(traj.PictureBox1, 600, 400)))
                              PressKey(traj, Keys.S)
                              Assert.Equal("1", traj.txtVehNo.Text)
                              PressKey(traj, Keys.C)
                              ' At frames 0 and 5 these two clicks become the Car rows in the cfg,
                              ' and each click steps on, ending at frame 10.
                              ClickAt(traj.PictureBox1, 600, 400)
                              ClickAt(traj.PictureBox1, 1, 2)
                              PressKey(traj, Keys.P)
                              PressKey(traj, Keys.N)
                              Assert.Empty(Answering(Sub() PressKey(traj, Keys.G)))
                              Assert.Equal("10", traj.txtFrameNo.Text)
                              ' This point at frame 10 is removed by D and does not appear in the
                              ' cfg.
                              ClickAt(traj.PictureBox1, 640, 420)
                              PressKey(traj, Keys.D)
                              Assert.Equal("10", traj.txtFrameNo.Text)
                              PressKey(traj, Keys.S)
                              ' After S starts vehicle 2, D leaves the frame at 10.
                              PressKey(traj, Keys.D)
                              Assert.Equal({"2", "10"}, {traj.txtVehNo.Text, traj.txtFrameNo.Text})
                              PressKey(traj, Keys.P)
                              Assert.Equal("5", traj.txtFrameNo.Text)
                              Assert.True(IsMarked(traj.PictureBox1, 0, 0))
                              Assert.False(IsMarked(traj.PictureBox1, 600, 400))
                          End Sub)
        ' Cfg layout: corner rows, one row per stored click (vehicle, frame, time, type, x, y),
        ' then step, L and B; time is frame over 25, e.g. 5 gives 0.2.
        Assert.Equal(CornerRows & "1,0,0,Car,600,400" & vbCrLf & "1,5,0.2,Car,1,2" & vbCrLf & "5" & vbCrLf & "20" & vbCrLf & "10" & vbCrLf, SessionFile(video, "cfg"))
    End Sub

    ''' <summary>Go To seeks to a time and refuses one past the end of the video or no number.</summary>
    <Fact>
    Public Sub GoToTime()
        Calibrated(NewVideo(), Sub(traj)
                                   ' 2 s times 25 frames per second gives frame 50; a time past
                                   ' the end is refused and the frame stays 50.
                                   Assert.Empty(SeekTo(traj, "2"))
                                   Assert.Equal({"50", "2"}, {traj.txtFrameNo.Text, traj.txtTime.Text})
                                   Assert.Equal({"Entered value greater than the length of video"}, SeekTo(traj, "10"))
                                   Assert.Equal("50", traj.txtFrameNo.Text)
                                   For Each refused As String In {"", "two"}
                                       Assert.Equal({"You did not enter a valid number"}, SeekTo(traj, refused))
                                   Next
                               End Sub)
    End Sub

    ''' <summary>Every vehicle click is exported with its real-world X and Y from the fitted camera, on a system with a decimal comma too.</summary>
    <Fact>
    Public Sub ExportDataGivesRealWorldCoordinates()
        Dim video As String = NewVideo()
        Dim csv As String = IO.Path.ChangeExtension(video, "csv")
        ' Under de-DE the accuracy is typed with a decimal comma, "0,2", and still gives a step of
        ' 5.
        InCulture("de-DE", Sub() Tracking(video, {"0,2"}, Sub(traj, opened)
                                                              Calibrate(traj.PictureBox1, "20,10")
                                                              PressKey(traj, Keys.B)
                                                              ' B chose Bike; ClickCorners stores one point on
                                                              ' each calibration corner, at frames 0, 5, 10 and
                                                              ' 15.
                                                              ClickCorners(traj.PictureBox1)
                                                              ' The csv path answers the save prompt raised by
                                                              ' export.
                                                              Assert.Equal({Fitted}, Answering({csv}, Sub() traj.cmdExport.PerformClick()))
                                                          End Sub))
        Dim rows As String() = SessionFile(video, "csv").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Vehicle No., Frame No, Time (s), Vehicle Type,  X (m), Y (m)", rows(0))
        Assert.Equal({"1,0,0,Bike", "1,5,0.2,Bike", "1,10,0.4,Bike", "1,15,0.6,Bike"}, rows.Skip(1).Select(Function(row) String.Join(",", row.Split(","c).Take(4))))
        ' A vehicle clicked on the rectangle's corners is placed on it: sides L and B, and its diagonal.
        Dim corner As Double()() = rows.Skip(1).Select(Function(row) row.Split(","c).Skip(4).Select(AddressOf Double.Parse).ToArray()).ToArray()
        Dim apart As Func(Of Integer, Integer, Double) = Function(a, b) Math.Sqrt((corner(a)(0) - corner(b)(0)) ^ 2 + (corner(a)(1) - corner(b)(1)) ^ 2)
        ' Corners 0–1 are L = 20 apart, 0–2 and 1–3 are B = 10, 2–3 is 20, and the diagonal is
        ' √(20² + 10²) = √500 ≈ 22.361.
        Assert.Equal({20.0, 10.0, 10.0, 20.0, 22.361}, {apart(0, 1), apart(0, 2), apart(1, 3), apart(2, 3), apart(0, 3)}.Select(Function(d) Math.Round(d, 3)))
    End Sub

    ''' <summary>Closing keeps points, step, L and B; opening again restores them and clicking goes on.</summary>
    <Fact>
    Public Sub ReopeningResumesTheSession()
        Dim video As String = NewVideo()
        Calibrated(video, Sub(traj)
                              ' U picks Bus; S after the click moves on to vehicle 2 before the
                              ' form closes.
                              PressKey(traj, Keys.U)
                              ClickAt(traj.PictureBox1, 600, 400)
                              PressKey(traj, Keys.S)
                          End Sub)
        ' No accuracy answers: the step comes back from the cfg, so no prompt is raised.
        Tracking(video, {}, Sub(traj, opened)
                                Assert.Equal({"Video calibration completed using earlier calibration pattern. Continue clicking the vehicles"}, opened)
                                Assert.Equal("2", traj.txtVehNo.Text)
                                PressKey(traj, Keys.H)
                                ClickAt(traj.PictureBox1, 700, 450)
                                Assert.Equal("5", traj.txtFrameNo.Text)
                            End Sub)
        ' The Heavy row's time 0.04 is frame 1 over 25 frames per second; the trailing step, L and
        ' B stay 5, 20 and 10.
        Assert.Equal(CornerRows & "1,0,0,Bus,600,400" & vbCrLf & "2,1,0.04,Heavy,700,450" & vbCrLf & "5" & vbCrLf & "20" & vbCrLf & "10" & vbCrLf, SessionFile(video, "cfg"))
    End Sub

    ''' <summary>
    ''' A cfg holding step 0, as the speed extractor leaves it, restores the calibration but asks
    ''' the accuracy again.
    ''' </summary>
    <Fact>
    Public Sub ACalibrationFromTheSpeedExtractorAsksTheAccuracyAgain()
        Dim video As String = NewVideo()
        IO.File.WriteAllText(IO.Path.ChangeExtension(video, "cfg"), CornerRows & "0" & vbCrLf & "20" & vbCrLf & "10" & vbCrLf)
        Tracking(video, {"0.2"}, Sub(traj, opened)
                                     Assert.Equal({"Video calibration completed using earlier calibration pattern. Continue clicking the vehicles"}, opened)
                                     PressKey(traj, Keys.A)
                                     ClickAt(traj.PictureBox1, 600, 400)
                                     ' Answer 0.2 becomes a step of 5, so the click after A moves
                                     ' from frame 0 to 5.
                                     Assert.Equal("5", traj.txtFrameNo.Text)
                                 End Sub)
    End Sub
End Class
