''' <summary>
''' Drives the program through its real entry point. A WinForms timer is started on the UI thread
''' before MyApplication.Main, whose message loop blocks there, so the tick fires inside that loop
''' once frmMain is up. The tick stops itself so it runs once, then clicks each of the three buttons
''' in turn. Each click must leave exactly one other visible form (Single throws otherwise); the
''' test records that form's title and whether frmMain is hidden, closes it and records frmMain
''' reappearing. Exceptions are recorded rather than thrown, so frmMain still closes and Main
''' returns, letting "program ended" and the recorded failure reach the assertion.
''' </summary>
Public Class StartTests
    ''' <summary>The program's own start shows frmMain; each button swaps it for its tool and back.</summary>
    <Fact>
    Public Sub StartWindowOpensEachToolAndComesBack()
        Dim seen As New List(Of String)
        OnUi(Sub()
                 Dim steps As New Windows.Forms.Timer With {.Interval = 200}
                 AddHandler steps.Tick,
                     Sub()
                         steps.Stop()
                         Dim start As Speed_Extraction.frmMain = Forms.frmMain
                         seen.Add(start.Text & " shown=" & start.Visible)
                         Try
                             For Each button As Button In {start.cmdCount, start.cmdSpeed, start.cmdTrajExtr}
                                 button.PerformClick()
                                 Dim tool As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Visible AndAlso f IsNot start)
                                 seen.Add(tool.Text & " shown, start shown=" & start.Visible)
                                 tool.Close()
                                 seen.Add("closed, start shown=" & start.Visible)
                             Next
                         Catch ex As Exception
                             seen.Add(ex.ToString())
                         End Try
                         start.Close()
                     End Sub
                 steps.Start()
                 Speed_Extraction.My.MyApplication.Main(New String() {})
                 seen.Add("program ended")
             End Sub)
        Assert.Equal(New String() {
            "Traffic Data Extractor - Example Institute of Technology shown=True",
            "Traffic Counting shown, start shown=False", "closed, start shown=True",
            "Speed Extraction shown, start shown=False", "closed, start shown=True",
            "Vehicle Trajectory Extractor shown, start shown=False", "closed, start shown=True",
            "program ended"}, seen)
    End Sub
End Class
