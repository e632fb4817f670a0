' Lets the user pick a folder, by dialog or command-line arguments, and lists each file's proposed
' new name after applying search/replace pairs stored in the user's registry options. Populate
' builds entries that pair the new display name with the file's full original path, and
' btnStart_Click walks that list and renames each file. sPath is shared state: the dialog or load
' handler sets it, Populate reads it, and the start handler uses it to spot unchanged names. When
' frmOptions is visible, a double-click copies the selected name into its search box.
Imports System.IO

Public Class frmMain
    Public sPath As String = ""
    Private nIndex As Integer = 0
    Private bRunning As Boolean = False
    Private bCancel As Boolean = False
    Private bStartUp As Boolean = True

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim sError As String = ""
        Dim nCount As Integer = 0
        If lstFiles.Items.Count > 0 Then
            For i As Integer = 0 To lstFiles.Items.Count - 1
                Dim sOld As String = lstFiles.Items(i).Value
                Dim sNew As String = lstFiles.Items(i).Display
                Try
                    ' Files whose new name gives the same full path are skipped and not counted.
                    ' The string comparison is case-sensitive.
                    If Not sOld = Path.Combine(sPath, sNew) Then
                        My.Computer.FileSystem.RenameFile(sOld, sNew)
                        nCount += 1
                    End If
                Catch ex As Exception
                    ' Only the last error message is kept, and the loop goes on to the next file.
                    sError = ex.Message
                End Try
            Next
            ' After renaming, the list is cleared and the application exits, so a batch runs at
            ' most once.
            lstFiles.DataSource = Nothing
            MsgBox(nCount.ToString & " Dateien umbenannt" & vbCrLf & vbCrLf & sError)
            Application.Exit()
        Else
            MsgBox("Keine Datei")
        End If

    End Sub
    Private Sub lstFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.DoubleClick
        If Not lstFiles.SelectedValue = "" Then
            If frmOptions.Visible Then
                Dim sEdited As String = lstFiles.SelectedItem.Display
                If sEdited.Contains(".") Then
                    ' Strips only the last extension, e.g. "report.v2.pdf" becomes "report.v2",
                    ' before it goes into the options search box.
                    sEdited = sEdited.Substring(0, sEdited.LastIndexOf("."))
                End If
                frmOptions.txSuche.Text = sEdited
            Else
                ' TopMost is dropped so the message box can appear above the options form, then
                ' restored.
                frmOptions.TopMost = False
                MsgBox(lstFiles.SelectedItem.Value & vbCrLf & vbCrLf & lstFiles.SelectedItem.Display, MsgBoxStyle.OkOnly, "MultiRename")
                frmOptions.TopMost = True
            End If
        End If
    End Sub
    Public Sub Populate(ByVal sPath As String)
        If sPath.Length > 0 Then
            lstFiles.DataSource = Nothing
            Dim aList As New ArrayList
            Dim d As New DirectoryInfo(sPath)
            Dim aFileInfo() As FileInfo = d.GetFiles("*")
            ' Options are read from the current user's registry, with an empty string as the
            ' default.
            Dim sOptions As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\caltaLix\MultiRename", "options", "")
            Dim sConverted As String
            Dim bReplaced As Boolean = False
            For i As Integer = 0 To aFileInfo.Length - 1
                sConverted = aFileInfo(i).Name
                If sConverted.Contains(".") Then
                    sConverted = sConverted.Substring(0, sConverted.LastIndexOf("."))
                End If
                If Not sOptions = "" Then
                    ' Entries are separated by ";" and split at the first "|" into search and
                    ' replace, where "@sp" and "@pipe" stand for ";" and "|". For example,
                    ' "a|b;x@pipex|y" replaces "a" with "b" and "x|x" with "y". Entries without
                    ' "|" are ignored.
                    Dim aOptions() As String = Split(sOptions, ";")
                    For row As Integer = 0 To aOptions.Length - 1
                        If aOptions(row).Contains("|") Then
                            Dim sSearch As String = aOptions(row).Substring(0, aOptions(row).IndexOf("|"))
                            Dim sReplace As String = aOptions(row).Substring(aOptions(row).IndexOf("|") + 1, aOptions(row).Length - aOptions(row).IndexOf("|") - 1)
                            sSearch = sSearch.Replace("@sp", ";")
                            sSearch = sSearch.Replace("@pipe", "|")
                            sReplace = sReplace.Replace("@sp", ";")
                            sReplace = sReplace.Replace("@pipe", "|")
                            ' String.Replace throws on an empty search value, so empty searches
                            ' are skipped.
                            If sSearch.Length > 0 Then
                                sConverted = sConverted.Replace(sSearch, sReplace)
                            End If
                        End If
                    Next
                End If
                ' Replacements touch only the base name. FileInfo.Extension, which includes the
                ' dot, is appended again and is empty for names without a dot.
                aList.Add(New ListEntry(sConverted & aFileInfo(i).Extension, aFileInfo(i).FullName))
            Next
            If aList.Count > 0 Then
                lstFiles.DataSource = aList
                lstFiles.DisplayMember = "Display"
                lstFiles.ValueMember = "Value"
                btnStart.Enabled = True
            Else
                ' The list stays cleared and the start button's state is left unchanged.
                MsgBox("Leerer Ordner", MsgBoxStyle.OkOnly, "Keine Dateien vorhanden")
            End If
        End If
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Using f As New FolderBrowserDialog
            ' If the dialog is cancelled, sPath keeps its previous value and Populate reloads that
            ' folder, or does nothing when it is empty.
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                sPath = f.SelectedPath
            End If
        End Using
        lblPath.Text = sPath
        Populate(sPath)
    End Sub

    Private Sub btnOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        frmOptions.Show()
    End Sub

    Private Sub lstFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFiles.SelectedIndexChanged

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim args() As String = Environment.GetCommandLineArgs()
        If args.Length > 1 Then
            ' Arguments are joined with spaces so that an unquoted path split at its spaces is
            ' rebuilt. For example, C:\My Files arrives as "C:\My" and "Files", builds " C:\My
            ' Files", and the leading space is removed below.
            For i As Integer = 1 To UBound(args)
                sPath &= " " & args(i)
            Next
            If sPath.StartsWith(" ") Then
                sPath = sPath.Substring(1, sPath.Length - 1)
            End If
            If sPath.Length > 0 Then
                lblPath.Text = sPath
                Populate(sPath)
            End If
        End If
    End Sub
End Class
