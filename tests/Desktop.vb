Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests as a user drives the program: every form lives on one thread, so the program's
''' default instances (My.Forms) are the same for every test, and dialogs are answered as they open.
''' </summary>
Friend Module Desktop
    Private ReadOnly work As New BlockingCollection(Of Action)()
    Private ReadOnly uiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim t As New Thread(Sub()
                                For Each job As Action In work.GetConsumingEnumerable()
                                    job()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs body on the thread that owns the forms and rethrows what it threw.</summary>
    Sub OnUi(ByVal body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then
            ExceptionDispatchInfo.Capture(failure).Throw()
        End If
    End Sub

    ReadOnly Property Forms As Speed_Extraction.My.MyProject.MyForms
        Get
            Return Speed_Extraction.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Runs body and answers every dialog it opens: an input box or file dialog gets the next reply
    ''' and its OK button; a message box is read and closed. Returns the messages in order.
    ''' </summary>
    Function Answering(ByVal replies As String(), ByVal body As Action) As List(Of String)
        Dim messages As New List(Of String)
        Dim pending As New Queue(Of String)(replies)
        Using timer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub() AnswerOpenDialogs(pending, messages)
            timer.Start()
            body()
        End Using
        Return messages
    End Function

    Function Answering(ByVal body As Action) As List(Of String)
        Return Answering(New String() {}, body)
    End Function

    Private Sub AnswerOpenDialogs(ByVal pending As Queue(Of String), ByVal messages As List(Of String))
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
            Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If message IsNot Nothing Then
                messages.Add(CStr(message.GetValue(dialog)))
                dialog.DialogResult = DialogResult.OK
            ElseIf pending.Count = 0 Then
                messages.Add("unanswered: " & dialog.Text)
                dialog.DialogResult = DialogResult.Cancel
            Else
                Dim entry As Control = dialog.Controls.Cast(Of Control)().First(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
                entry.Text = pending.Dequeue()
                CType(dialog.AcceptButton, Button).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Shows a tool, runs body and closes the tool again if body left it open.</summary>
    Sub WithForm(ByVal form As Form, ByVal body As Action)
        form.Show()
        Try
            body()
        Finally
            If Not form.IsDisposed Then
                form.Close()
            End If
        End Try
    End Sub

    ''' <summary>Calls a control's protected On... method, as the window system does for a user.</summary>
    Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        Try
            target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {args})
        Catch ex As TargetInvocationException
            ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        End Try
    End Sub

    Sub PressKey(ByVal form As Form, ByVal key As Keys, Optional ByVal times As Integer = 1)
        For press As Integer = 1 To times
            Raise(form, "OnKeyDown", New KeyEventArgs(key))
        Next
    End Sub

    ''' <summary>Presses G and answers the Go To prompt with seconds: returns the messages shown.</summary>
    Function SeekTo(ByVal form As Form, ByVal seconds As String) As List(Of String)
        Return Answering({seconds}, Sub() PressKey(form, Keys.G))
    End Function

    ''' <summary>Presses the keys, lets the form run a moment and returns the messages shown.</summary>
    Function PressKeys(ByVal form As Form, ByVal ParamArray keys As Keys()) As List(Of String)
        Return Answering(Sub()
                             For Each key As Keys In keys
                                 PressKey(form, key)
                             Next
                             Pump(100)
                         End Sub)
    End Function

    ''' <summary>Four calibration corners, as the forms store them, that fit a camera for "20,10".</summary>
    ReadOnly Corners As Point() = {New Point(573, 365), New Point(289, 417), New Point(784, 494), New Point(448, 586)}

    ''' <summary>The same corners as the .cfg stores them, clicked on frame 1.</summary>
    Friend ReadOnly CornerRows As String = String.Concat(Corners.Select(Function(corner) "1,1,0.04,," & corner.X & "," & corner.Y & vbCrLf))

    ''' <summary>Clicks the four corners, answers "L,B" and returns the messages shown.</summary>
    Function Calibrate(ByVal picture As PictureBox, ByVal lengthBreadth As String) As List(Of String)
        Return Answering({lengthBreadth}, Sub() ClickCorners(picture))
    End Function

    Sub ClickCorners(ByVal picture As PictureBox)
        For Each corner As Point In Corners
            ClickAt(picture, corner.X, corner.Y)
        Next
    End Sub

    ''' <summary>Clicks the picture at (x, y) of its own area, wherever its window is.</summary>
    Sub ClickAt(ByVal picture As PictureBox, ByVal x As Integer, ByVal y As Integer)
        Cursor.Position = picture.PointToScreen(New Point(x, y))
        Raise(picture, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Chooses a file in an open dialog and runs its FileOk handler.</summary>
    Sub ChooseFile(ByVal dialog As FileDialog, ByVal path As String)
        dialog.FileName = path
        Raise(dialog, "OnFileOk", New ComponentModel.CancelEventArgs())
    End Sub

    ''' <summary>Lets the window system run, so timers tick, for the given time.</summary>
    Sub Pump(ByVal milliseconds As Integer)
        Dim stopAt As Date = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < stopAt
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>Runs body with the forms' thread in the named culture, as on a system set to it.</summary>
    Sub InCulture(ByVal name As String, ByVal body As Action)
        Dim usual As Globalization.CultureInfo = Nothing
        OnUi(Sub()
                 usual = Thread.CurrentThread.CurrentCulture
                 Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
             End Sub)
        Try
            body()
        Finally
            OnUi(Sub() Thread.CurrentThread.CurrentCulture = usual)
        End Try
    End Sub

    ''' <summary>Presses Play and lets the video run until the timer stops, for 20 seconds at most: returns the messages shown.</summary>
    Function PlayToTheEnd(ByVal timer As Windows.Forms.Timer, ByVal play As Button) As List(Of String)
        timer.Interval = 32
        play.PerformClick()
        Dim stopAt As Date = Date.Now.AddSeconds(20)
        Return Answering(Sub()
                             While timer.Enabled AndAlso Date.Now < stopAt
                                 Pump(50)
                             End While
                         End Sub)
    End Function

    ''' <summary>A new folder holding road.mp4: a 320x240 test pattern, 25 frames per second.</summary>
    Function NewVideo(Optional ByVal seconds As Integer = 4) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "tde-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim video As String = IO.Path.Combine(folder, "road.mp4")
        Using ffmpeg As Process = Process.Start("ffmpeg", "-v error -f lavfi -i testsrc=duration=" & seconds & ":size=320x240:rate=25 -pix_fmt yuv420p " & video)
            ffmpeg.WaitForExit()
        End Using
        Return video
    End Function

    Function SessionFile(ByVal video As String, ByVal extension As String) As String
        Return IO.File.ReadAllText(IO.Path.ChangeExtension(video, extension))
    End Function

    Function IsMarked(ByVal picture As PictureBox, ByVal x As Integer, ByVal y As Integer) As Boolean
        Return CType(picture.Image, Bitmap).GetPixel(x, y).ToArgb() = Color.GreenYellow.ToArgb()
    End Function
End Module
