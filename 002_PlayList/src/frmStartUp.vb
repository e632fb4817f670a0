''' <summary>
''' Shows frmPlayList and hides it at load, and on closing sets its bEnde so the playlist's own
''' closing takes the exit path, then ends the application.
''' </summary>
Public Class frmStartUp

    Private Sub frmStartUp_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()

    End Sub

    Private Sub frmStartUp_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        frmPlayList.bEnde = True
    End Sub

    Private Sub frmStartUp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        frmPlayList.Show()
        frmPlayList.Visible = False

    End Sub
End Class
