''' <summary>
''' Edits the rename rules that frmMain.Populate reads: each rule is "search|replace", the rules
''' are joined by ";", and ";" and "|" inside a rule are written as "@sp" and "@pipe".
''' </summary>
Public Class frmOptions
    Private Const sKey As String = "HKEY_CURRENT_USER\Software\caltaLix\MultiRename"

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim sOptions As String = My.Computer.Registry.GetValue(sKey, "options", "")
        Dim sRule As String = Escape(txSuche.Text) & "|" & Escape(txErsetzen.Text)
        If sOptions = "" Then
            sOptions = sRule
        Else
            sOptions = sOptions & ";" & sRule
        End If
        My.Computer.Registry.SetValue(sKey, "options", sOptions)
        frmMain.Populate(frmMain.sPath)
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        My.Computer.Registry.SetValue(sKey, "options", "")
        frmMain.Populate(frmMain.sPath)
    End Sub

    Private Function Escape(ByVal sText As String) As String
        Return sText.Replace(";", "@sp").Replace("|", "@pipe")
    End Function
End Class
