Imports Speed_Extraction

Public Class CountTests
    ''' <summary>Shows Vehicle Counting, opens the video, runs body with the messages shown on opening, closes.</summary>
    Private Shared Sub Counting(ByVal video As String, ByVal body As Action(Of frmCount, List(Of String)))
        ' Runs on the UI thread that owns the default frmCount. The messages handed to body are
        ' the boxes collected while the file is chosen, so a box shown on opening is read and
        ' closed instead of blocking.
        OnUi(Sub()
                 Dim count As frmCount = Forms.frmCount
                 WithForm(count, Sub() body(count, Answering(Sub() ChooseFile(count.OpenFileDialog1, video))))
             End Sub)
    End Sub

    ''' <summary>The first frame, frame number, time and total frames are shown.</summary>
    <Fact>
    Public Sub OpeningAVideoShowsItsFirstFrame()
        Counting(NewVideo(), Sub(count, opened)
                                 Assert.Empty(opened)
                                 ' Time is frame number over frame rate. Frame 1 of the 25 fps
                                 ' pattern shows 1/25 = 0.04 s, and 4 s hold 4 × 25 = 100 frames.
                                 Assert.Equal({"1", "0.04", "100"}, {count.txtFrameNo.Text, count.txtTime.Text, count.txtTotFrames.Text})
                                 Assert.Equal(New Size(320, 240), count.PictureBox1.Image.Size)
                             End Sub)
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNoVideoIsRefused()
        ' Overwriting road.mp4 with text makes the stub's Capture constructor throw IOException,
        ' either because ffprobe fails or because no width entry comes back.
        Dim notVideo As String = NewVideo()
        IO.File.WriteAllText(notVideo, "no video here")
        Counting(notVideo, Sub(count, opened)
                               Assert.Equal({"File format not supported"}, opened)
                               Assert.True(count.cmdOpen.Enabled)
                           End Sub)
    End Sub

    ''' <summary>No key works before a video; play and pause, slow, fast down to its floor, go to a time or refuse it.</summary>
    <Fact>
    Public Sub PlaybackControls()
        OnUi(Sub()
                 Dim count As frmCount = Forms.frmCount
                 WithForm(count, Sub()
                                     ' No replies are queued, so an input box from G would be
                                     ' recorded as "unanswered: " plus its title. The empty list
                                     ' therefore also shows that no prompt opened without a video.
                                     Assert.Empty(PressKeys(count, Keys.Space, Keys.G, Keys.A))
                                     Assert.Equal({"Play", ""}, {count.cmdPause.Text, count.txtVehNo.Text})
                                 End Sub)
             End Sub)
        Counting(NewVideo(), Sub(count, opened)
                                 PressKey(count, Keys.S, 4)
                                 ' Four S presses leave 256 ms per frame, so the 700 ms of play
                                 ' that follows covers only about two ticks.
                                 Assert.Equal(256, count.Timer1.Interval)
                                 count.cmdPause.PerformClick()
                                 Pump(700)
                                 PressKey(count, Keys.Space)
                                 Dim paused As String = count.txtFrameNo.Text
                                 Assert.Equal("Play", count.cmdPause.Text)
                                 Assert.True(CInt(paused) > 1)
                                 ' Another 200 ms of pumping after the pause must leave the frame
                                 ' number unchanged, which shows the timer stopped.
                                 Pump(200)
                                 Assert.Equal(paused, count.txtFrameNo.Text)

                                 Dim messages As List(Of String) = Answering(Sub() PressKey(count, Keys.F, 9))
                                 ' From 256 ms, eight halvings reach 1 ms (128, 64, 32, 16, 8, 4,
                                 ' 2, 1). Of the nine F presses, the expected result is the floor
                                 ' plus a single limit message.
                                 Assert.Equal(1, count.Timer1.Interval)
                                 Assert.Equal({"Cannot increase the speed. Limit reached"}, messages)

                                 SeekTo(count, "2")
                                 ' Seeking to 2 s lands on frame 2 × 25 = 50.
                                 Assert.Equal({"50", "2"}, {count.txtFrameNo.Text, count.txtTime.Text})
                                 ' An empty reply, a word and 9 s, past the 4 s video, each get
                                 ' the same single refusal.
                                 For Each refused As String In {"", "two", "9"}
                                     Assert.Equal({"Entered value greater than length of video or you did not enter an integer value"}, SeekTo(count, refused))
                                 Next
                             End Sub)
    End Sub

    <Fact>
    Public Sub PlaybackStopsAtTheLastFrame()
        Counting(NewVideo(1), Sub(count, opened)
                                  ' One second at 25 fps is 25 frames. Reaching the end must show
                                  ' no box, put the button back on Play and leave frame 25
                                  ' showing.
                                  Assert.Empty(PlayToTheEnd(count.Timer1, count.cmdPause))
                                  Assert.Equal({"Play", "25"}, {count.cmdPause.Text, count.txtFrameNo.Text})
                              End Sub)
    End Sub

    ''' <summary>A click draws the reference line, and it stays on the frames that follow.</summary>
    <Fact>
    Public Sub ClickDrawsTheReferenceLine()
        Counting(NewVideo(), Sub(count, opened)
                                 ' IsMarked compares one pixel of the displayed image with
                                 ' GreenYellow. A click at row 1 must colour row 0.
                                 ClickAt(count.PictureBox1, 640, 1)
                                 Assert.True(IsMarked(count.PictureBox1, 640, 0))
                                 ClickAt(count.PictureBox1, 640, 300)
                                 Assert.True(IsMarked(count.PictureBox1, 640, 300))
                                 count.Timer1.Interval = 256
                                 count.cmdPause.PerformClick()
                                 Pump(300)
                                 count.cmdPause.PerformClick()
                                 ' On the newly played frame, sampled near the left edge, rows 298
                                 ' to 301 around the click at 300 are marked and rows 297 and 302
                                 ' are not, so the line is four rows thick.
                                 Assert.Equal({False, True, True, False}, {297, 298, 301, 302}.Select(Function(row) IsMarked(count.PictureBox1, 5, row)))
                             End Sub)
    End Sub

    ''' <summary>Each class key records number, frame, time and class, kept in the .cfk on close.</summary>
    <Fact>
    Public Sub ClassKeysCountVehicles()
        Dim video As String = NewVideo()
        Counting(video, Sub(count, opened)
                            ' A at frame 1 records vehicle 1. After the seek to frame 50, C and L
                            ' record vehicles 2 and 3, and txtVehNo shows 4, the next number.
                            PressKey(count, Keys.A)
                            SeekTo(count, "2")
                            PressKey(count, Keys.C)
                            PressKey(count, Keys.L)
                            Assert.Equal("4", count.txtVehNo.Text)
                        End Sub)
        ' Read after Counting returns, when WithForm has closed the form. Each row holds number,
        ' frame, time and class name.
        Assert.Equal("1,1,0.04,Auto" & vbCrLf & "2,50,2,Car" & vbCrLf & "3,50,2,LCV" & vbCrLf, SessionFile(video, "cfk"))
    End Sub

    ''' <summary>The summary CSV counts each class in its column, on a system with a decimal comma too.</summary>
    <Fact>
    Public Sub ExportSummaryCountsEachClass()
        Dim video As String = NewVideo()
        InCulture("de-DE", Sub() Counting(video, Sub(count, opened)
                                                     ' Two A presses and one press each of the six other
                                                     ' class keys should give 2 in the first column and 1
                                                     ' in every other.
                                                     For Each key As Keys In {Keys.A, Keys.A, Keys.B, Keys.C, Keys.U, Keys.H, Keys.M, Keys.L}
                                                         PressKey(count, key)
                                                     Next
                                                     ' Sets the save path and raises FileOk directly, so
                                                     ' no save dialog opens.
                                                     ChooseFile(count.SaveFileDialog1, IO.Path.ChangeExtension(video, "csv"))
                                                 End Sub))
        ' The count line carries no trailing line break.
        Assert.Equal("Auto, Bike, Car, Bus, Heavy, Multi Axle, LCV" & vbCrLf & "2,1,1,1,1,1,1", SessionFile(video, "csv"))
    End Sub

    ''' <summary>Opening the video again reloads the rows, the numbering and the position, on a system with a decimal comma too.</summary>
    <Fact>
    Public Sub ReopeningResumesTheSession()
        Dim video As String = NewVideo()
        InCulture("de-DE", Sub()
                               Counting(video, Sub(count, opened) PressKey(count, Keys.A))
                               Counting(video, Sub(count, opened)
                                                   ' Both reopenings land on the frame of the last
                                                   ' recorded vehicle: frame 1 here, frame 50 next
                                                   ' time.
                                                   Assert.Equal({"Previous data loaded successfully. Continue counting"}, opened)
                                                   Assert.Equal({"2", "1"}, {count.txtVehNo.Text, count.txtFrameNo.Text})
                                                   SeekTo(count, "2")
                                                   PressKey(count, Keys.B)
                                               End Sub)
                               Counting(video, Sub(count, opened)
                                                   Assert.Equal({"3", "50"}, {count.txtVehNo.Text, count.txtFrameNo.Text})
                                                   PressKey(count, Keys.C)
                                               End Sub)
                           End Sub)
        ' Rows from earlier sessions are kept and new ones appended. Times still use a point,
        ' 0.04, although every session ran in de-DE.
        Assert.Equal("1,1,0.04,Auto" & vbCrLf & "2,50,2,Bike" & vbCrLf & "3,50,2,Car" & vbCrLf, SessionFile(video, "cfk"))
    End Sub

    <Fact>
    Public Sub ReopeningASessionWithNoVehiclesStartsAfresh()
        Dim video As String = NewVideo()
        Counting(video, Sub(count, opened)
                        End Sub)
        Counting(video, Sub(count, opened)
                            ' A session closed with no vehicle reloads nothing. No message is
                            ' shown and numbering starts at 1, so one A press shows 2.
                            Assert.Empty(opened)
                            PressKey(count, Keys.A)
                            Assert.Equal("2", count.txtVehNo.Text)
                        End Sub)
    End Sub
End Class
