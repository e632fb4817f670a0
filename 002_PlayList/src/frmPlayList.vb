''' <summary>
''' Keeps a tray-driven playlist in step with VLC. It reads a now-playing file naming an index and
''' an encoded folder, loads that playlist's lines from a txt file, and starts VLC on the chosen
''' mp3. A FileSystemWatcher reloads whenever the now-playing file is written. A timer polls the VLC
''' window title and moves to the next or a random track when the title falls back to the idle
''' caption. Each track change and each exit is reported by overwriting the companion tmp file, and
''' closing only hides the form until bEnde is set.
''' </summary>
Public Class frmPlayList
    ''' <summary>
    ''' Set before Close to mean a real exit; while False, FormClosing cancels and hides instead.
    ''' frmStartUp also sets it from outside.
    ''' </summary>
    Public bEnde As Boolean = False

    Dim sNowPlayingFile As String = My.Settings.NowPlayingFile

    ''' <summary>
    ''' Path prefix of the current playlist: "txt" and "tmp" are appended with no separator to name
    ''' its line file and its message file.
    ''' </summary>
    Dim sTempFile As String = ""
    Dim sOptionFile As String = ""
    Dim sCurrentPath As String = ""
    Dim sScrollTo As String = ""
    ''' <summary>
    ''' Index field of the current track, taken from the now-playing file or the played line; after
    ''' a title change the timer treats 0 as the end of play.
    ''' </summary>
    Dim nIndex As Integer = 0

    ''' <summary>
    ''' Position of the current track in lbPlaylist, which need not equal its index field.
    ''' </summary>
    Dim nSelected As Integer = 0
    ''' <summary>
    ''' Read from the tmp file when a new playlist loads, and written back there as the last step of
    ''' an exit.
    ''' </summary>
    Dim nScrollTop As Long

    ''' <summary>
    ''' Last seen VLC window title; cleared after a new playlist loads, so the next tick takes the
    ''' current title as its baseline.
    ''' </summary>
    Dim sTitle As String = ""
    Dim bPlayRandom As Boolean = False
    Dim bShow As Boolean = False


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next

        ' With bEnde False this Close only hides the form through FormClosing, and the tick goes
        ' on.
        If sTempFile.Length = 0 Then Me.Close()

        ' The scroll position is written after the close, whose handler writes "mark0", and is
        ' the last the program writes.
        If bEnde Then
            Me.Close()
            IO.File.WriteAllText(sTempFile & "tmp", nScrollTop.ToString())
            Exit Sub
        End If

        ' Only the first process found is watched.
        Dim pVlc() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("vlc")

        If pVlc.Length > 0 Then
            ' On the first tick after a load, VLC already showing its idle title means nothing is
            ' playing, so the program ends.
            If sTitle.Length = 0 Then
                sTitle = pVlc(0).MainWindowTitle
                If sTitle = "VLC media player" Then
                    IO.File.WriteAllText(sTempFile & "tmp", "mark0")
                    Threading.Thread.Sleep(1000)
                    bEnde = True
                End If
            Else
                ' A title change such as "a.mp3 - VLC media player" becoming "VLC media player"
                ' means the track finished.
                If pVlc(0).MainWindowTitle <> sTitle Then

                    If pVlc(0).MainWindowTitle = "VLC media player" Then
                        If bPlayRandom Then
                            Dim rRnd As New Random()
                            lbPlaylist.SelectedIndex = rRnd.Next(0, lbPlaylist.Items.Count)
                            PlaySelected()
                        Else
                            ' Sequential play stops after the last item; unlike the tray click, it
                            ' does not wrap.
                            If nSelected < lbPlaylist.Items.Count - 1 Then
                                nSelected = nSelected + 1
                                lbPlaylist.SelectedIndex = nSelected
                                PlaySelected()
                            Else
                                nIndex = 0
                            End If
                        End If


                    End If

                    If nIndex = 0 Then
                        Threading.Thread.Sleep(1000)
                        bEnde = True
                    End If

                End If
                ' Storing the new title means only the next change triggers again.
                sTitle = pVlc(0).MainWindowTitle
            End If

            Dim sCaption As String = pVlc(0).MainWindowTitle
            ' For example, "a.mp3 - VLC media player" is shown as "a.mp3".
            sCaption = sCaption.Replace(" - VLC media player", "")

            Label1.Text = sCaption

        Else
            ' With no VLC process left, mark0 is written and the next tick ends the program.
            IO.File.WriteAllText(sTempFile & "tmp", "mark0")
            Threading.Thread.Sleep(1000)
            bEnde = True
        End If

    End Sub

    ''' <summary>
    ''' Called at load and on every write to the now-playing file. The timer is off meanwhile, so a
    ''' tick cannot act on a half-loaded list.
    ''' </summary>
    Private Sub LoadCurrentFile()
        On Error Resume Next
        Timer1.Enabled = False

        nSelected = 0

        Dim sLines As String
        Dim sFileName As String = ""

        Dim nLine As Integer

        sLines = IO.File.ReadAllText(sNowPlayingFile)
        ' A now-playing file that cannot be read (its writer still holds it) keeps the list.
        If sLines Is Nothing Then
            Timer1.Enabled = True
            Exit Sub
        End If

        ' "12,rest" gives nIndex 12 and sFileName "rest"; the tmp file gets "mark12" at once.
        If sLines.Contains(",") Then
            nIndex = sLines.Substring(0, sLines.IndexOf(","))
            sFileName = sLines.Substring(sLines.IndexOf(",") + 1, sLines.Length - sLines.IndexOf(",") - 1)
            IO.File.WriteAllText(sTempFile & "tmp", "mark" & nIndex.ToString())
        Else
            ' A bare name keeps the current playlist, so only reselection and play happen below.
            sFileName = sTempFile
        End If

        ' The last path segment encodes a folder. "C__Music_My@uLine@Album" becomes
        ' "C:\Music\My_Album". "__" must go before "_", and "@uLine@" must go after it, or
        ' restored underscores would become backslashes.
        If sFileName.Contains("\") Then
            sOptionFile = sFileName.Substring(sFileName.LastIndexOf("\") + 1, sFileName.Length - sFileName.LastIndexOf("\") - 1)
            sOptionFile = sOptionFile.Replace("__", ":\")
            sOptionFile = sOptionFile.Replace("_", "\")
            sOptionFile = sOptionFile.Replace("@uLine@", "_")
            sOptionFile = sOptionFile.Replace("¿", "?")
            sOptionFile = sOptionFile.Replace("@STERN@", "*")

            ' The name ends in "." so that appending "txt" and "tmp" forms extensions, and that
            ' dot is not part of the folder.
            If sOptionFile.EndsWith(".") Then
                sOptionFile = sOptionFile.Substring(0, sOptionFile.Length - 1)
            End If

            If sOptionFile.Contains("?") Then
                sOptionFile = sOptionFile.Substring(0, sOptionFile.IndexOf("?"))
            End If

            ' Kept for the folder menu item.
            sCurrentPath = sOptionFile
            sOptionFile = sOptionFile + "\options.ini"
        End If

        If IO.File.Exists(sOptionFile) Then
            sLines = IO.File.ReadAllText(sOptionFile)

            ' Case-insensitive substring test, so "PlayRandom=Yes" anywhere in the file turns
            ' random play on.
            If sLines.ToLower.Contains("playrandom=yes") Then
                bPlayRandom = True
            Else
                bPlayRandom = False
            End If
        Else
            bPlayRandom = False
        End If

        If sTempFile = sFileName Then
            For nLine = 0 To lbPlaylist.Items.Count - 1
                ' The trailing comma keeps index 1 from matching a line starting "12,".
                If lbPlaylist.Items(nLine).StartsWith(nIndex.ToString() & ",") Then
                    nSelected = nLine
                    lbPlaylist.SelectedIndex = nSelected
                    Exit For
                End If
            Next

            PlaySelected()
            Timer1.Enabled = True
        Else
            sTempFile = sFileName
            Dim sFiles() As String = IO.File.ReadAllLines(sTempFile & "txt")

            If sFiles.Length > 0 Then
                ' The ListBox is bound to the array of lines, each of the form index,scroll,file.
                lbPlaylist.DataSource = Nothing
                lbPlaylist.DataSource = sFiles

                For nLine = 0 To sFiles.Length - 1
                    If sFiles(nLine).StartsWith(nIndex.ToString() & ",") Then
                        nSelected = nLine
                        lbPlaylist.SelectedIndex = nSelected
                        Exit For
                    End If
                Next

                Dim sScroll As String = IO.File.ReadAllText(sTempFile & "tmp")

                ' The tmp file also carries mark and scroll messages; only a plain number is taken
                ' as the scroll value.
                If IsNumeric(sScroll) Then
                    nScrollTop = Val(sScroll)

                End If

                PlaySelected()
                sTitle = ""
                Timer1.Enabled = True
            Else
                ' An empty playlist file closes the form, which just hides it unless bEnde is set.
                Me.Close()
            End If

        End If
    End Sub

    Private Sub frmPlayList_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' A real exit reports mark0, and closing frmStartUp then exits the application.
        If bEnde Then
            IO.File.WriteAllText(sTempFile & "tmp", "mark0")
            ' The tray icon goes first: Mono hangs or fails at the end while it still shows.
            NotifyIcon.Dispose()
            frmStartUp.Close()
        Else
            ' Otherwise the form stays alive in the tray, and its timer and watcher keep running.
            e.Cancel = True
            Me.Hide()
            bShow = False
        End If

    End Sub

    Private Sub frmPlayList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Size = New System.Drawing.Point(750, 450)
        ' Places the window in the bottom-right corner of the working area.
        Me.Location = New System.Drawing.Point(My.Computer.Screen.WorkingArea.Width - Me.Width, My.Computer.Screen.WorkingArea.Height - Me.Height)
        If IO.File.Exists(sNowPlayingFile) Then
            LoadCurrentFile()

            Dim fiCur As New IO.FileInfo(sNowPlayingFile)
            ' Mono keeps the filter of a watcher that already runs, so it is stopped before the
            ' new path and filter are set and started again below.
            FileSystemWatcher1.EnableRaisingEvents = False
            FileSystemWatcher1.Path = fiCur.Directory.FullName
            ' Only writes to that one file trigger LoadCurrentFile.
            FileSystemWatcher1.NotifyFilter = IO.NotifyFilters.LastWrite
            FileSystemWatcher1.Filter = fiCur.Name

            FileSystemWatcher1.EnableRaisingEvents = True

            ' Runs one check at once instead of waiting for the first interval.
            Call Timer1_Tick(Nothing, Nothing)


        Else
            ' With no now-playing file there is nothing to follow, so the program exits.
            bEnde = True
            Me.Close()
        End If


    End Sub

    Private Sub NotifyIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then

            If bPlayRandom Then
                Dim rRnd As New Random()

                lbPlaylist.SelectedIndex = rRnd.Next(0, lbPlaylist.Items.Count)
                PlaySelected()

            Else
                ' A left tray click skips a track and wraps from the last item to the first.
                If nSelected < lbPlaylist.Items.Count - 1 Then
                    nSelected = nSelected + 1
                    lbPlaylist.SelectedIndex = nSelected
                    PlaySelected()
                Else
                    nSelected = 0
                    lbPlaylist.SelectedIndex = nSelected
                    PlaySelected()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Plays the selected line. "3,T03,D:\M\a.mp3" gives nIndex 3, sScrollTo "T03" and file
    ''' "D:\M\a.mp3"; with only one comma there is no file.
    ''' </summary>
    Private Sub PlaySelected()
        If lbPlaylist.SelectedIndex > -1 Then
            nSelected = lbPlaylist.SelectedIndex

            Dim sFileName As String = ""

            Dim sLine As String = lbPlaylist.SelectedItem

            If sLine.Contains(",") Then
                sScrollTo = sLine.Substring(sLine.IndexOf(",") + 1, sLine.Length - sLine.IndexOf(",") - 1)
                If sScrollTo.Contains(",") Then
                    sFileName = sScrollTo.Substring(sScrollTo.IndexOf(",") + 1, sScrollTo.Length - sScrollTo.IndexOf(",") - 1)
                    sScrollTo = sScrollTo.Substring(0, sScrollTo.IndexOf(","))
                End If
                nIndex = sLine.Substring(0, sLine.IndexOf(","))
            End If

            Dim fiFile As New IO.FileInfo(sFileName)

            ' Only mp3 files are handed to VLC, and --one-instance passes them to an already
            ' running player.
            If fiFile.Extension.ToLower = ".mp3" Then
                Dim Proc As New Process

                Proc.StartInfo.UseShellExecute = True
                Proc.StartInfo.RedirectStandardOutput = False
                Proc.StartInfo.FileName = "C:\Programme\VideoLAN\VLC\vlc.exe"
                Proc.StartInfo.Arguments = "--one-instance """ & fiFile.FullName & """"
                Proc.Start()
                Proc.Dispose()
            End If

            ' The string index plus 1 is added as a number, so position 0 shows as song 1.
            NotifyIcon.Text = "Song " & (nSelected.ToString() + 1) & " von " & lbPlaylist.Items.Count.ToString
            If bPlayRandom Then
                NotifyIcon.Text = "Zufällige Wiedergabe"
            End If

            IO.File.WriteAllText(sTempFile & "tmp", "mark" & nIndex.ToString())

            ' Both messages overwrite the same file, so the pause is the only window in which the
            ' mark line can be read.
            Threading.Thread.Sleep(500)
            IO.File.WriteAllText(sTempFile & "tmp", "scroll" & sScrollTo)
        End If
    End Sub

    ''' <summary>
    ''' Choosing a line plays it and hides the list.
    ''' </summary>
    Private Sub lbPlaylist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPlaylist.Click
        PlaySelected()
        Me.Hide()
        bShow = False

    End Sub

    Private Sub lbPlaylist_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPlaylist.DoubleClick

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick
        On Error Resume Next

        Me.Hide()
        bShow = False

        ' Always picks a random track, whether or not random play is set.
        Dim rRnd As New Random()
        Me.Hide()
        bShow = False

        lbPlaylist.SelectedIndex = rRnd.Next(0, lbPlaylist.Items.Count)
        PlaySelected()
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub

    Private Sub ExitPlaylisrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitPlaylisrToolStripMenuItem.Click
        ' Setting bEnde first makes this Close a real exit instead of a hide.
        bEnde = True
        Me.Close()
    End Sub

    Private Sub lbPlaylist_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbPlaylist.SelectedIndexChanged

    End Sub

    Private Sub FileSystemWatcher1_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher1.Changed
        Select Case e.ChangeType
            Case IO.WatcherChangeTypes.Changed
                ' Only content changes reload; other change types are ignored.
                LoadCurrentFile()

            Case Else

        End Select
    End Sub

    Private Sub NotifyIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDoubleClick

    End Sub

    Private Sub OrdnerAnzeigenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OrdnerAnzeigenToolStripMenuItem.Click
        If IO.Directory.Exists(sCurrentPath) Then
            Dim Proc As New Process

            Proc.StartInfo.UseShellExecute = True
            Proc.StartInfo.RedirectStandardOutput = False
            Proc.StartInfo.FileName = "D:\@\@\@.exe"
            ' The quotes keep the folder's backslashes, which Mono's argument parsing would drop.
            Proc.StartInfo.Arguments = "GoDir """ & sCurrentPath & """;;;cData"
            Proc.Start()
            ' After the external program starts, mark and scroll are sent again with the same
            ' pause as in PlaySelected.
            Threading.Thread.Sleep(1000)
            IO.File.WriteAllText(sTempFile & "tmp", "mark" & nIndex.ToString())

            Threading.Thread.Sleep(500)
            IO.File.WriteAllText(sTempFile & "tmp", "scroll" & sScrollTo)

        End If

    End Sub
End Class
