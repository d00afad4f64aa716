''' <summary>
''' Works as a menu: each of its three buttons shows another form through its default instance, then
''' hides this form, which stays loaded rather than closed.
''' </summary>
Public Class frmMain

    Private Sub cmdTrajExtr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrajExtr.Click
        ' The other form is shown before this one is hidden, so a window is on screen throughout
        ' the switch.
        frmTrajExtr.Show()
        Me.Hide()
    End Sub

    Private Sub cmdSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpeed.Click
        frmspeedextrnew.Show()
        Me.Hide()

    End Sub

    Private Sub cmdCount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCount.Click
        frmCount.Show()
        Me.Hide()
    End Sub
End Class
