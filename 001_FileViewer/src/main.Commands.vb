' Handles one command per program start and then exits with 0. The command-line arguments are
' joined into one string and split into three parts: a keyword, a parameter, and an optional extra
' part after ";;;" that can carry a TEMP=…tmp name. A single Select Case branch then runs for the
' keyword. Most branches call module helpers and then GoDir, RefreshFolder or GoOptions to
' redisplay. Startup first fills shared module values (sMyName, sStandardOrdner, sTempPath,
' sCurrentTempFile, sCurrentSearch), and the branches read them, so that setup must come before
' the dispatch. Folder option commands work as read-modify-write: GetFolderInfo fills the bFolder
' flags and s-values, one value is changed, and WriteFolderOptions writes the whole set back.
Imports System.Windows.Forms
Imports System.Text
Imports System.IO

Partial Module main
    ''' <summary>
    ''' Windows Forms dialogs used below, such as FolderBrowserDialog, OpenFileDialog,
    ''' SaveFileDialog and ColorDialog, need a single-threaded apartment, so the entry point is
    ''' marked STAThread.
    ''' </summary>
    <STAThread()> _
    Public Function Main(ByVal CmdArgs() As String) As Integer
        ' sInput keeps the whole joined command line so the outer error handler can show which
        ' command failed.
        Dim sInput As String = ""

        ' Cuts everything from the last dot, so a value such as "viewer.exe" becomes "viewer". The
        ' bare name is later combined with ".ini" and ".exe".
        If sMyName.Contains(".") Then sMyName = sMyName.Substring(0, sMyName.LastIndexOf("."))

        ' A space in the program's folder only produces a warning and the run continues. A space
        ' in the program name also clears bStart, which skips every command below.
        If sMyPath.Contains(" ") Then MsgBox("Es dürfen keine Leerzeichen im Pfad zu diesem Programm sein." & vbNewLine & vbNewLine & "Verschieben Sie diese Datei: " & vbNewLine & sMyPath & sMyName & ".exe" & vbNewLine & vbNewLine & "in einen Ordner ohne Leerzeichen im Pfad.", MsgBoxStyle.SystemModal, "Programmfehler")
        If sMyName.Contains(" ") Then
            MsgBox("Es dürfen keine Leerzeichen im Programmnamen sein." & vbNewLine & vbNewLine & "Benennen Sie diese Datei um: " & vbNewLine & sMyPath & sMyName & ".exe", MsgBoxStyle.SystemModal, "Programmfehler")
            bStart = False
        End If

        Try
            ' Everything in this block, including the whole command dispatch, runs only while
            ' bStart is still set.
            If bStart Then
                Dim sIni As String = sMyPath & sMyName & ".ini"
                ' The StandardFolder value is used only when the program's ini file exists and the
                ' value is non-empty. Otherwise the program folder is used, which ADDLINKSTANDARD
                ' later treats as "no standard folder chosen yet".
                If File.Exists(sIni) AndAlso GetValue("StandardFolder") <> "" Then
                    sStandardOrdner = GetValue("StandardFolder")
                Else
                    sStandardOrdner = sMyPath
                End If

                sTempPath = GetValue("Temp")
                ' Without a Temp value no command runs and the program ends here with 0.
                If sTempPath.Length = 0 Then Return 0
                ' A trailing backslash is enforced because later paths are built by plain
                ' concatenation, e.g. sTempPath & "current.txt" or sTempPath & getTempName(...) &
                ' ".tmp".
                If Not sTempPath.EndsWith("\") Then sTempPath += "\"

                ' Resorcen in den Temppfad kopieren
                initResources(sTempPath)

                Dim n As Integer
                Dim sCmd As String = ""
                Dim sParam As String = ""

                ' Alle Argumente in einem String zusammenfassen
                sCmd = ""
                ' Rejoins the arguments with single spaces so a path the runtime split at its
                ' spaces is whole again: {"GODIR", "D:\My", "Music"} becomes " GODIR D:\My Music".
                ' With no arguments UBound returns -1, the loop does not run and the string stays
                ' empty.
                For n = 0 To UBound(CmdArgs)
                    sCmd = sCmd & " " & CmdArgs(n)
                Next

                ' Drops the one leading space that the loop puts before the first argument.
                If sCmd.StartsWith(" ") Then sCmd = sCmd.Substring(1, sCmd.Length - 1)
                ' Saved before the splitting below changes sCmd, so error messages show the full
                ' original input.
                sInput = sCmd
                Dim sFunction As String = ""

                ' Befehlszeile analysieren
                If sCmd.Contains(";;;") Then
                    ' Text before the first ";;;" is the command with its parameter, and text
                    ' after it is the extra part. For example, "DOCMD D:\a?x;;;TEMP=abc.tmp" gives
                    ' sFunction "DOCMD D:\a?x" and sCmd "TEMP=abc.tmp". Without ";;;" the whole
                    ' line is the command and the extra part is empty.
                    sFunction = sCmd.Substring(0, sCmd.IndexOf(";;;"))
                    sCmd = sCmd.Substring(sCmd.IndexOf(";;;") + 3, sCmd.Length - sCmd.IndexOf(";;;") - 3)
                Else
                    sFunction = sCmd
                    sCmd = ""
                End If

                ' temporäre Datei merken
                If sCmd.Length > 0 Then
                    ' The extra part is kept only when it starts with TEMP= in any case and ends
                    ' with tmp. The first 5 and the last 3 characters are cut, so "TEMP=abc.tmp"
                    ' leaves "abc." in sCurrentTempFile. RUNFILE later writes that value into
                    ' current.txt.
                    If sCmd.ToUpper.StartsWith("TEMP=") And sCmd.ToLower.EndsWith("tmp") Then
                        sCurrentTempFile = sCmd.Substring(5, sCmd.Length - 8)
                    End If
                End If

                ' Terminalparameter auftrennen
                sParam = ""
                ' The keyword ends at the first space, and the whole rest, spaces included, is the
                ' parameter. For example, "GODIR D:\My Music" gives "GODIR" and "D:\My Music". A
                ' keyword without a space has an empty parameter.
                If sFunction.Contains(" ") Then
                    sParam = sFunction.Substring(sFunction.IndexOf(" ") + 1, sFunction.Length - sFunction.IndexOf(" ") - 1)
                    sFunction = sFunction.Substring(0, sFunction.IndexOf(" "))
                Else
                    sParam = ""
                End If

                ' Keywords are compared in upper case, so their spelling on the command line is
                ' case-insensitive.
                Select Case sFunction.ToUpper
                    ' With no arguments at all, the view opens at the stored CurrentPath, or at
                    ' "Start" when none is stored. DeleteTempFile is called for that same path
                    ' first.
                    Case Is = ""
                        Dim sStartPath As String = GetValue("CurrentPath")
                        If sStartPath = "" Then sStartPath = "Start"
                        DeleteTempFile(sStartPath)
                        GoDir(sStartPath)
                    ' Shows the parameter between > and < so leading or trailing spaces are
                    ' visible.
                    Case Is = "DODEBUG"
                        MsgBox("Debug" & vbNewLine & vbNewLine & "Param >" & sParam & "<")
                    Case Is = "GOLAST"
                        ' Clears any search pattern before returning to the stored CurrentPath.
                        sCurrentSearch = ""
                        Dim sPath As String = GetValue("CurrentPath")
                        GoDir(sPath)
                    Case Is = "DOCMD"
                        ' The parameter becomes the search pattern. A pattern without "*" gets one
                        ' appended, e.g. "D:\Music?rock" becomes "D:\Music?rock*".
                        sCurrentSearch = sParam
                        If Not sCurrentSearch.Contains("*") Then sCurrentSearch = sCurrentSearch & "*"

                        ' temporäre Datei mit aktueller Scrollposition suchen
                        Dim sTestPath As String = ""
                        Dim sTempFile As String = ""
                        ' When the pattern contains "?", the part before it is the folder to open,
                        ' and getTempName builds the temp file name from the full pattern. Without
                        ' "?" both stay empty. File.Exists("") is then false and the CurrentPath
                        ' fallback below is used.
                        If sCurrentSearch.Contains("?") Then
                            sTestPath = sCurrentSearch.Substring(0, sCurrentSearch.IndexOf("?"))
                            sTempFile = sTempPath & getTempName(sCurrentSearch) & ".tmp"
                        End If
                        ' The stored scroll position reaches nScrollTop only when the file holds a
                        ' number. The file is deleted either way, so a position is used at most
                        ' once.
                        If File.Exists(sTempFile) Then
                            Dim sTemp As String = File.ReadAllText(sTempFile)
                            If IsNumeric(sTemp) Then nScrollTop = CInt(sTemp)
                            File.Delete(sTempFile)
                        End If

                        System.Threading.Thread.Sleep(300)
                        Try
                            ' Directory.Exists is false for an empty or missing folder, so those
                            ' cases open the stored CurrentPath instead. Errors from GoDir are
                            ' reported here and do not reach the outer handler.
                            If Directory.Exists(sTestPath) Then
                                GoDir(sTestPath)
                            Else
                                GoDir(GetValue("CurrentPath"))
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "DOCMD - main")
                        End Try
                    Case Is = "DOPLAYRANDOM"
                        ' GetFolderInfo fills the folder values for sParam. Every value is written
                        ' back unchanged except the random-play flag, which is inverted to toggle
                        ' it: currently random writes "no", otherwise "yes".
                        GetFolderInfo(sParam)
                        Dim sOptionFolderDirIndexStart As String = booleanToString(bFolderIndexDir)
                        Dim sOptionFolderFileIndexStart As String = booleanToString(bFolderIndexFile)
                        Dim sOptionFolderPlayStart As String = booleanToString(bFolderPlay)
                        Dim sOptionFolderRandomStart As String = ""
                        If bFolderPlayRandom Then
                            sOptionFolderRandomStart = "no"
                        Else
                            sOptionFolderRandomStart = "yes"
                        End If
                        Dim sOptionFolderHideUpStart As String = booleanToString(bFolderHideDirUp)
                        Dim sOptionFolderShowImagesStart As String = booleanToString(bFolderShowImages)
                        Dim sOptionFolderProtectedStart As String = booleanToString(bFolderProtected)
                        Dim sOptionCloseWindowStart As String = booleanToString(bCloseWindow)
                        ' Argument order of WriteFolderOptions as used throughout: target, title,
                        ' background image, background colour, text colour, then the yes/no texts
                        ' for play, random, hide-up, directory index, file index, show images,
                        ' protected and close window.
                        WriteFolderOptions(sParam, sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, sOptionFolderPlayStart, sOptionFolderRandomStart, sOptionFolderHideUpStart, sOptionFolderDirIndexStart, sOptionFolderFileIndexStart, sOptionFolderShowImagesStart, sOptionFolderProtectedStart, sOptionCloseWindowStart)
                        RefreshFolder(sParam)
                    Case Is = "DOOPTIONSOK"
                        Dim sRefreshPath As String = ""
                        ' The parameter has the form "folder?rest". Only the folder part is
                        ' refreshed, while DoFolderTitle receives the whole parameter. Without "?"
                        ' the refresh path stays empty.
                        If sParam.Contains("?") Then
                            sRefreshPath = sParam.Substring(0, sParam.IndexOf("?"))
                        End If
                        DoFolderTitle(sParam)
                        RefreshFolder(sRefreshPath)

                    Case Is = "DOROOTTEXTCOLOR"
                        ' The root colour, text colour and image commands take no parameter and
                        ' refresh with an empty folder argument.
                        DoRootTextColor()
                        RefreshFolder("")

                    Case Is = "DOROOTCOLOR"
                        DoRootColor()
                        RefreshFolder("")

                    Case Is = "DOROOTIMAGE"
                        DoRootImage()
                        RefreshFolder("")

                    Case Is = "DOFOLDERTITLE"
                        ' The title change is followed by a refresh of the same folder. The
                        ' colour, text colour and image commands below leave any redisplay to
                        ' their helpers.
                        DoFolderTitle(sParam)
                        RefreshFolder(sParam)

                    Case Is = "DOFOLDERCOLOR"
                        DoFolderColor(sParam)

                    Case Is = "DOFOLDERTEXTCOLOR"
                        DoFolderTextColor(sParam)

                    Case Is = "DOFOLDERIMAGE"
                        DoFolderImage(sParam)

                    Case Is = "GODIR"
                        Dim sNewPath As String = sParam
                        ' A parameter naming a folder's options.ini opens the options page in
                        ' FOLDER mode instead of navigating. Any other path goes through
                        ' DeleteTempFile and is then displayed.
                        If sNewPath.EndsWith("\options.ini") Then
                            GoOptions(sNewPath, "FOLDER")
                        Else
                            DeleteTempFile(sNewPath)
                            GoDir(sNewPath)
                        End If
                    Case Is = "DODRIVEOPTIONS"
                        ' Drive options are kept next to the program and named after the drive
                        ' letter. "E:\" is lowercased and stripped of ":\" to give sMyPath &
                        ' "e.ini".
                        Dim sOptions As String = sMyPath & sParam.ToLower.Replace(":\", "") & ".ini"
                        If Not File.Exists(sOptions) Then
                            Try
                                Dim sTitle As String = ""
                                ' DriveInfo throws for a parameter that is not a valid drive, and
                                ' the Catch below reports it. The options page is still opened
                                ' afterwards.
                                Dim dInfo As New System.IO.DriveInfo(sParam)
                                sTitle = dInfo.VolumeLabel
                                ' The title is the volume label plus the drive letter: label
                                ' "Music" on "E:\" gives "Music (E:)". An unlabelled drive uses
                                ' the raw parameter, such as "E:\".
                                If sTitle.Length = 0 Then
                                    sTitle = sParam
                                Else
                                    sTitle = sTitle & " (" & sParam.ToUpper.Replace("\", "") & ")"
                                End If
                                ' New drive options use no background image, a white background
                                ' and black text. Play, protected and close window are "yes";
                                ' random, hide-up, both indexes and show images are "no".
                                WriteFolderOptions(sOptions, sTitle, "no", "White", "Black", "yes", "no", "no", "no", "no", "no", "yes", "yes")
                                RefreshFolder(sParam)
                            Catch ex As Exception
                                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Optionen")
                            End Try
                        End If

                        ' Runs whether the options file already existed, was just created, or
                        ' failed to be created.
                        GoOptions(sOptions, "DRIVE")

                    Case Is = "APPENDFILE"
                        Dim sFile As String = sParam
                        ' A missing file, or an extension other than .mp3, .m3u or .txt, is
                        ' ignored without any message.
                        If File.Exists(sFile) Then
                            Dim iInfo As New System.IO.FileInfo(sFile)
                            Select Case iInfo.Extension.ToLower
                                Case Is = ".mp3", ".m3u"
                                    AddPlayListMp3(sParam)
                                Case Is = ".txt" ' Playlist
                                    ' The .txt file is read line by line into textArray. It is
                                    ' accepted only with exactly one line, and that line must name
                                    ' an existing file, which is then added like an mp3 entry.
                                    Dim textArray As New ArrayList
                                    Using streamReader As StreamReader = New StreamReader(iInfo.FullName)
                                        Dim line As String = ""
                                        Do
                                            line = streamReader.ReadLine()
                                            If line IsNot Nothing Then textArray.Add(line)
                                        Loop While line IsNot Nothing
                                    End Using
                                    If textArray.Count = 1 Then
                                        For Each li As String In textArray
                                            ' A line naming a folder, or naming nothing that
                                            ' exists, is rejected with a message and nothing is
                                            ' added.
                                            If Directory.Exists(li) Then
                                                MsgBox(sParam, MsgBoxStyle.Exclamation, "APPENDFILE - main")
                                            ElseIf File.Exists(li) Then
                                                AddPlayListMp3(li)
                                            Else
                                                MsgBox("Filetyp falsch" & vbNewLine & sParam, MsgBoxStyle.Exclamation, "APPENDFILE - main")
                                            End If
                                        Next
                                    Else
                                        ' Empty or multi-line text files are rejected.
                                        MsgBox("Filetyp falsch" & vbNewLine & sParam, MsgBoxStyle.Exclamation, "APPENDFILE - main")
                                    End If
                            End Select
                        End If
                    Case Is = "DOMULTIMOVE"
                        MultiMove(sParam)

                    Case Is = "RUNDIR"
                        PlayFolder(sParam)

                    Case Is = "ADDLINK"
                        AddLink(sParam)

                    Case Is = "ADDLINKSTANDARD"
                        ' A standard folder still equal to the program folder means none has been
                        ' chosen. The user picks one, it gets a trailing backslash, the link is
                        ' written there and the folder is stored through SetValue. Cancelling the
                        ' dialog changes nothing.
                        If sStandardOrdner = sMyPath Then
                            Using dlgStandard As New FolderBrowserDialog
                                If dlgStandard.ShowDialog = DialogResult.OK Then
                                    sStandardOrdner = dlgStandard.SelectedPath & "\"
                                    Dim sLinkFile As String = sParam
                                    ' The link file takes the parameter's file name with its
                                    ' extension replaced by .txt and holds the full parameter as
                                    ' its only line. For example, "D:\Music\song.mp3" becomes
                                    ' sStandardOrdner & "song.txt". A parameter without a
                                    ' separator writes no file.
                                    If sLinkFile.IndexOfAny({"\"c, "/"c}) >= 0 Then
                                        sLinkFile = sStandardOrdner & sLinkFile.Substring(sLinkFile.LastIndexOfAny({"\"c, "/"c}) + 1, sLinkFile.Length - sLinkFile.LastIndexOfAny({"\"c, "/"c}) - 1)
                                        If sLinkFile.Contains(".") Then sLinkFile = sLinkFile.Substring(0, sLinkFile.LastIndexOf(".")) & ".txt"
                                        Dim writer As New StreamWriter(sLinkFile, False, Encoding.UTF8)
                                        writer.WriteLine(sParam)
                                        writer.Close()
                                    End If
                                    SetValue("StandardFolder", sStandardOrdner)
                                End If
                            End Using
                        Else
                            ' With a standard folder already chosen, the user only confirms.
                            ' Nothing is written if that folder no longer exists or the prompt is
                            ' cancelled.
                            If Directory.Exists(sStandardOrdner) Then
                                If MsgBox("Soll die Verknüpfung in diesen Ordner erstellt werden?" & vbNewLine & vbNewLine & sStandardOrdner, MsgBoxStyle.OkCancel, "Verknüpfung erstellen") = MsgBoxResult.Ok Then
                                    Dim sLinkFile As String = sParam
                                    If sLinkFile.IndexOfAny({"\"c, "/"c}) >= 0 Then
                                        sLinkFile = sStandardOrdner & sLinkFile.Substring(sLinkFile.LastIndexOfAny({"\"c, "/"c}) + 1, sLinkFile.Length - sLinkFile.LastIndexOfAny({"\"c, "/"c}) - 1)
                                        If sLinkFile.Contains(".") Then sLinkFile = sLinkFile.Substring(0, sLinkFile.LastIndexOf(".")) & ".txt"
                                        Dim writer As New StreamWriter(sLinkFile, False, Encoding.UTF8)
                                        writer.WriteLine(sParam)
                                        writer.Close()
                                    End If
                                End If
                            End If
                        End If

                    Case Is = "DODELETEFOLDER"
                        Dim sDir As String = sParam
                        ' GetFolderInfo sets bFolderProtected for this folder, and a protected
                        ' folder is not deleted here.
                        GetFolderInfo(sDir)
                        If bFolderProtected Then
                            MsgBox("Ordner ist geschützt", MsgBoxStyle.Exclamation)
                        Else
                            If MsgBox("Ordner löschen" & vbNewLine & vbNewLine & sDir, MsgBoxStyle.YesNo, "Ordner löschen") = MsgBoxResult.Yes Then
                                ' Deletes the folder with all its contents, then refreshes the
                                ' parent: "D:\a\b" refreshes "D:\a".
                                Directory.Delete(sDir, True)
                                sDir = sDir.Substring(0, sDir.LastIndexOfAny({"\"c, "/"c}))
                                RefreshFolder(sDir)
                            End If
                        End If

                    Case Is = "DOEDITFILE"
                        Dim pName As String = sParam
                        ' Opens the file in notepad.exe from the Windows system folder. The name
                        ' is quoted so a path with spaces stays one argument.
                        Dim p As New System.Diagnostics.Process()
                        p.StartInfo.UseShellExecute = True
                        p.StartInfo.RedirectStandardOutput = False
                        p.StartInfo.FileName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\notepad.exe"
                        p.StartInfo.Arguments = """" & pName & """"
                        p.Start()

                    Case Is = "DORENAMEFILE"
                        Dim sFile As String = sParam
                        ' Splits at the last separator and then at the last dot:
                        ' "D:\a\song.old.mp3" gives path "D:\a", name "song.old" and extension
                        ' ".mp3".
                        Dim sPath As String = sFile.Substring(0, sFile.LastIndexOfAny({"\"c, "/"c}))
                        Dim sName As String = sFile.Substring(sFile.LastIndexOfAny({"\"c, "/"c}) + 1, sFile.Length - sFile.LastIndexOfAny({"\"c, "/"c}) - 1)
                        Dim sExt As String = ""
                        If sName.Contains(".") Then
                            sExt = sName.Substring(sName.LastIndexOf("."), sName.Length - sName.LastIndexOf("."))
                            sName = sName.Substring(0, sName.LastIndexOf("."))
                        End If
                        ' The input box offers only the name, and the old extension is appended
                        ' again, so renaming cannot change the extension. An empty result, as from
                        ' Cancel, re-shows the original file. An unchanged name does nothing.
                        Dim sNewName As String = InputBox("Dateiname: " & vbNewLine & vbNewLine & sName & sExt, sFile, sName)
                        If sNewName.Length > 0 Then
                            If sNewName <> sName Then
                                Try
                                    ' RenameFile takes only the new file name, so the file stays
                                    ' in its folder. After the refresh, a one-second pause comes
                                    ' before the renamed file is shown. On failure the error is
                                    ' shown and then the original file.
                                    My.Computer.FileSystem.RenameFile(sFile, sNewName & sExt)
                                    RefreshFolder(sPath)
                                    System.Threading.Thread.Sleep(1000)
                                    ShowFile(sPath & "\" & sNewName & sExt)
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                    ShowFile(sFile)
                                End Try
                            End If
                        Else
                            ShowFile(sFile)
                        End If

                    Case Is = "DOMOVEFILE"
                        Dim sFile As String = sParam
                        Dim sName As String = sFile.Substring(sFile.LastIndexOfAny({"\"c, "/"c}), sFile.Length - sFile.LastIndexOfAny({"\"c, "/"c}))
                        ' The save dialog starts with the current full path, and the path the user
                        ' confirms is the move target.
                        Using dlg As New SaveFileDialog
                            dlg.Title = "Datei Verschieben"
                            dlg.FileName = sFile
                            If dlg.ShowDialog = DialogResult.OK Then
                                Dim sPath As String = sFile.Substring(0, sFile.LastIndexOfAny({"\"c, "/"c}))
                                Try
                                    File.Move(sFile, dlg.FileName)
                                    RefreshFolder(sPath)
                                Catch ex As Exception
                                    ' A failed move is retried once. Before the retry, every
                                    ' process named vlc in any case is asked to close its main
                                    ' window, killed when CloseMainWindow returns False, and the
                                    ' code waits three seconds. A second failure is not caught
                                    ' here and reaches the outer handler.
                                    Dim procList = Process.GetProcesses
                                    For Each pr In procList
                                        If String.Compare(pr.ProcessName, "vlc", True) = 0 Then
                                            If Not pr.CloseMainWindow Then pr.Kill()
                                        End If
                                    Next
                                    System.Threading.Thread.Sleep(3000)
                                    File.Move(sFile, dlg.FileName)
                                    RefreshFolder(sPath)
                                End Try
                            End If
                        End Using

                    Case Is = "DOCOPYFILE"
                        Dim sFile As String = sParam
                        Dim sName As String = sFile.Substring(sFile.LastIndexOfAny({"\"c, "/"c}), sFile.Length - sFile.LastIndexOfAny({"\"c, "/"c}))
                        Using dlg As New SaveFileDialog
                            dlg.Title = "Datei Kopieren"
                            dlg.FileName = sFile
                            If dlg.ShowDialog = DialogResult.OK Then
                                Try
                                    ' File.Copy does not overwrite, so an existing target ends in
                                    ' the error message.
                                    File.Copy(sFile, dlg.FileName)
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                End Try
                            End If
                        End Using

                    Case Is = "DODELETEFILE"
                        Dim sFile As String = sParam
                        Try
                            ' Only an existing file is offered for deletion, and only after a Yes
                            ' in the confirmation box.
                            If File.Exists(sFile) Then
                                If MsgBox("Datei löschen" & vbNewLine & vbNewLine & sFile, MsgBoxStyle.YesNo, "Datei löschen") = MsgBoxResult.Yes Then
                                    File.Delete(sFile)
                                    Dim sPath As String = sFile.Substring(0, sFile.LastIndexOfAny({"\"c, "/"c}))
                                    RefreshFolder(sPath)
                                End If
                            End If
                        Catch ex1 As Exception
                            Try
                                ' On failure the same vlc processes are closed or killed as in
                                ' DOMOVEFILE. After one second the delete is retried, and if that
                                ' also fails the message of the first error is shown.
                                Dim procList = Process.GetProcesses
                                For Each pr In procList
                                    If String.Compare(pr.ProcessName, "vlc", True) = 0 Then
                                        If Not pr.CloseMainWindow Then pr.Kill()
                                    End If
                                Next
                                System.Threading.Thread.Sleep(1000)
                                File.Delete(sFile)
                                Dim sPath As String = sFile.Substring(0, sFile.LastIndexOfAny({"\"c, "/"c}))
                                RefreshFolder(sPath)
                            Catch ex2 As Exception
                                MsgBox(ex1.Message)
                            End Try
                        End Try

                    Case Is = "DOSHOWFILE"
                        Dim sFile As String = sParam
                        ' Nonexistent files are ignored.
                        If File.Exists(sFile) Then
                            ShowFile(sFile)
                        End If

                    Case Is = "CHANGESHOWIMAGES"
                        Dim sFolder As String = sParam
                        ' Option toggles refuse the program folder itself: they only show its path
                        ' and write nothing.
                        If sFolder = sMyPath Then
                            MsgBox(sFolder)
                        Else
                            ' GetFolderInfo loads the current values and this flag is inverted.
                            ' All values are written back through GetStringBool, so the other
                            ' options are kept.
                            GetFolderInfo(sFolder)
                            Dim sShowImages As String = ""
                            If bFolderShowImages Then
                                sShowImages = "no"
                            Else
                                sShowImages = "yes"
                                bFolderShowImages = False
                            End If
                            WriteFolderOptions(sFolder, sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, GetStringBool(bFolderPlay), GetStringBool(bFolderPlayRandom), GetStringBool(bFolderHideDirUp), GetStringBool(bFolderIndexDir), GetStringBool(bFolderIndexFile), sShowImages, GetStringBool(bFolderProtected), GetStringBool(bCloseWindow))
                        End If
                    Case Is = "CHANGEINDEXDIR"
                        Dim sFolder As String = sParam
                        If sFolder = sMyPath Then
                            MsgBox(sFolder)
                        Else
                            GetFolderInfo(sFolder)
                            Dim sCDir As String = ""
                            ' Turning the directory index on also clears bFolderIndexFile before
                            ' writing, so enabling one index turns the other off. Turning it off
                            ' leaves the file index as it was.
                            If bFolderIndexDir Then
                                sCDir = "no"
                            Else
                                sCDir = "yes"
                                bFolderIndexFile = False
                            End If
                            WriteFolderOptions(sFolder, sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, GetStringBool(bFolderPlay), GetStringBool(bFolderPlayRandom), GetStringBool(bFolderHideDirUp), sCDir, GetStringBool(bFolderIndexFile), GetStringBool(bFolderShowImages), GetStringBool(bFolderProtected), GetStringBool(bCloseWindow))
                        End If
                    Case Is = "CHANGEINDEXFILE"
                        Dim sFolder As String = sParam
                        If sFolder = sMyPath Then
                            MsgBox(sFolder)
                        Else
                            GetFolderInfo(sFolder)
                            Dim sCFile As String = ""
                            ' Mirror of CHANGEINDEXDIR: turning the file index on clears the
                            ' directory index.
                            If bFolderIndexFile Then
                                sCFile = "no"
                            Else
                                sCFile = "yes"
                                bFolderIndexDir = False
                            End If
                            WriteFolderOptions(sFolder, sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, GetStringBool(bFolderPlay), GetStringBool(bFolderPlayRandom), GetStringBool(bFolderHideDirUp), GetStringBool(bFolderIndexDir), sCFile, GetStringBool(bFolderShowImages), GetStringBool(bFolderProtected), GetStringBool(bCloseWindow))
                        End If

                    Case Is = "CHANGEPROTECTED"
                        Dim sFolder As String = sParam
                        If sFolder = sMyPath Then
                            MsgBox(sFolder)
                        Else
                            GetFolderInfo(sFolder)
                            Dim sProtected As String = ""
                            ' Toggles the protection flag that DODELETEFOLDER checks before
                            ' deleting.
                            If bFolderProtected Then
                                sProtected = "no"
                            Else
                                sProtected = "yes"
                            End If
                            WriteFolderOptions(sFolder, sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, GetStringBool(bFolderPlay), GetStringBool(bFolderPlayRandom), GetStringBool(bFolderHideDirUp), GetStringBool(bFolderIndexDir), GetStringBool(bFolderIndexFile), GetStringBool(bFolderShowImages), sProtected, GetStringBool(bCloseWindow))
                        End If

                    Case Is = "DORESETIMAGE"
                        Dim sFolder As String = sParam
                        If sFolder = sMyPath Then
                            MsgBox(sFolder)
                        Else
                            GetFolderInfo(sFolder)
                            ' Only the background image is reset, to "default", and all other
                            ' values are kept.
                            WriteFolderOptions(sFolder, sFolderTitle, "default", sFolderBackGroundColor, sFolderTextColor, GetStringBool(bFolderPlay), GetStringBool(bFolderPlayRandom), GetStringBool(bFolderHideDirUp), GetStringBool(bFolderIndexDir), GetStringBool(bFolderIndexFile), GetStringBool(bFolderShowImages), GetStringBool(bFolderProtected), GetStringBool(bCloseWindow))
                        End If
                        ' The refresh, and the reopening of the folder's options page after a
                        ' one-second pause, happen even when the program folder was refused above.
                        RefreshFolder(sFolder)
                        System.Threading.Thread.Sleep(1000)
                        GoOptions(sFolder & "\options.ini", "FOLDER")

                    Case Is = "DOPAINT"
                        Dim sPicture As String = sParam
                        ' The picture goes to OpenPaint only when the file exists, and the same
                        ' check guards OpenGimp below.
                        If File.Exists(sPicture) Then OpenPaint(sPicture)

                    Case Is = "DOGIMP"
                        Dim sPicture As String = sParam
                        If File.Exists(sPicture) Then OpenGimp(sPicture)

                    Case Is = "DONEWFOLDEROPTIONS"
                        ' The options file sits inside the folder as options.ini, and its title is
                        ' the last path segment: "D:\Music\Rock" gives "Rock". Nothing is written
                        ' unless the user answers Yes.
                        Dim sBasePath As String = sParam
                        Dim sOptions As String = sBasePath & "\options.ini"
                        Dim sName As String = sBasePath
                        If sName.IndexOfAny({"\"c, "/"c}) >= 0 Then sName = sName.Substring(sName.LastIndexOfAny({"\"c, "/"c}) + 1, sName.Length - sName.LastIndexOfAny({"\"c, "/"c}) - 1)
                        If MsgBox("Dieser Ordner enthält keine Optionen." & vbNewLine & "Sollen die Optionen jetzt erstellt werden?" & vbNewLine & vbNewLine & sOptions, MsgBoxStyle.YesNo, "Optionen für diesen Ordner") = MsgBoxResult.Yes Then
                            WriteFolderOptions(sOptions, sName, "no", "White", "Black", "yes", "no", "no", "no", "no", "no", "yes", "yes")
                            RefreshFolder(sBasePath)
                        End If

                    Case Is = "DOADDFOLDER"
                        Dim sCurrentFolder As String = sParam
                        Dim dlgAddFolder As New FolderBrowserDialog
                        Using dlgAddFolder
                            If dlgAddFolder.ShowDialog = DialogResult.OK Then
                                ' A selected path ending in a separator is a drive root such as
                                ' "E:\", which is refused.
                                If dlgAddFolder.SelectedPath.EndsWith("\") Or dlgAddFolder.SelectedPath.EndsWith("/") Then
                                    MsgBox("Der ausgewählte Pfad ist ein Laufwerk." & vbNewLine & vbNewLine & "Es können nur Ordner angehängt werden.", MsgBoxStyle.Exclamation, "Kein Ordner")
                                Else
                                    Dim sFolder As String = dlgAddFolder.SelectedPath
                                    ' Writes a link file named after the chosen folder's last
                                    ' segment into the current folder, holding the full selected
                                    ' path. For example, "E:\Music\Rock" added to "D:\Links" gives
                                    ' "D:\Links\Rock.txt".
                                    sFolder = sFolder.Substring(sFolder.LastIndexOfAny({"\"c, "/"c}) + 1, sFolder.Length - sFolder.LastIndexOfAny({"\"c, "/"c}) - 1)
                                    Try
                                        File.WriteAllText(sCurrentFolder & "\" & sFolder & ".txt", dlgAddFolder.SelectedPath, Encoding.UTF8)
                                    Catch ex As Exception
                                        MsgBox(ex.Message & vbNewLine & vbNewLine & sCurrentFolder & vbNewLine & vbNewLine & dlgAddFolder.SelectedPath, MsgBoxStyle.Exclamation, "main DOADDFOLDER")
                                    End Try
                                End If
                            End If
                        End Using
                        ' The current folder is refreshed even after Cancel or a refused drive.
                        RefreshFolder(sCurrentFolder)
                    Case Is = "DOFOLDEROPTIONS"
                        Dim sOptionsFolder As String = sParam
                        Dim sOptionsFile As String = sOptionsFolder & "\options.ini"
                        Dim sOptionsTitle As String = sOptionsFolder
                        If sOptionsTitle.IndexOfAny({"\"c, "/"c}) >= 0 Then sOptionsTitle = sOptionsTitle.Substring(sOptionsTitle.LastIndexOfAny({"\"c, "/"c}) + 1, sOptionsTitle.Length - sOptionsTitle.LastIndexOfAny({"\"c, "/"c}) - 1)
                        ' Existing options open directly. Otherwise, after a Yes, default options
                        ' are written, the folder is refreshed and the options page opens after a
                        ' one-second pause.
                        If File.Exists(sOptionsFile) Then
                            GoOptions(sOptionsFile, "FOLDER")
                        Else
                            Try
                                If MsgBox("Sollen Optionen für diesen Ordner angelegt werden", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    WriteFolderOptions(sOptionsFile, sOptionsTitle, "default", "default", "default", "yes", "no", "no", "no", "no", "no", "yes", "yes")
                                    RefreshFolder(sOptionsFolder)
                                    System.Threading.Thread.Sleep(1000)
                                    GoOptions(sOptionsFile, "FOLDER")
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End If
                    Case Is = "DOMOVEHERE"
                        Dim sNewFolder As String = sParam
                        Dim dlgMove As New OpenFileDialog
                        Using dlgMove
                            dlgMove.Multiselect = True
                            If dlgMove.ShowDialog = DialogResult.OK Then
                                Dim sa() As String = dlgMove.FileNames
                                Dim sSource As String = dlgMove.FileName
                                ' Only a single selected file is moved. With several files
                                ' selected nothing happens.
                                If sa.Length = 1 Then
                                    ' The source name is cut from its last separator inclusive, so
                                    ' moving "C:\in\a.mp3" to "D:\out" gives "D:\out\a.mp3".
                                    Dim sDest As String = sParam & sSource.Substring(sSource.LastIndexOfAny({"\"c, "/"c}), sSource.Length - sSource.LastIndexOfAny({"\"c, "/"c}))
                                    File.Move(sSource, sDest)
                                    RefreshFolder(sNewFolder)
                                End If
                            End If
                        End Using
                    Case Is = "DONEWFOLDER"
                        Dim sCurrentFolder As String = sParam
                        Dim sNewFolder As String = InputBox("Neuen Ordner erstellen in:" & vbNewLine & vbNewLine & sCurrentFolder & "\", "Neuen Ordner erstellen")
                        ' An empty name, as from Cancel, creates nothing, and an existing folder
                        ' is only reported. A new folder gets default options with protection
                        ' "no". The current folder is refreshed in every case.
                        If sNewFolder.Length > 0 Then
                            If Directory.Exists(sCurrentFolder & "\" & sNewFolder) Then
                                MsgBox("Ordner existiert bereits.")
                            Else
                                Directory.CreateDirectory(sCurrentFolder & "\" & sNewFolder)
                                WriteFolderOptions(sCurrentFolder & "\" & sNewFolder, sNewFolder, "default", "default", "default", "yes", "no", "no", "no", "no", "no", "no", "yes")
                            End If
                        End If
                        RefreshFolder(sCurrentFolder)

                    Case Is = "RUNPROCESS"
                        Dim sProcess As String = sParam
                        ' An existing file is started through the shell, so it opens with the
                        ' program Windows associates with it.
                        If File.Exists(sProcess) Then
                            Dim pProcess As New System.Diagnostics.Process()
                            pProcess.StartInfo.UseShellExecute = True
                            pProcess.StartInfo.RedirectStandardOutput = False
                            pProcess.StartInfo.FileName = sProcess
                            pProcess.Start()
                        End If

                    Case Is = "RUNFILE"
                        Dim sPlayParam As String = ""
                        Dim FilePlay As String = sParam
                        Dim sFileNumber As String = ""
                        ' The parameter may start with a numeric list index and a comma:
                        ' "3,D:\a.mp3" gives number "3" and path "D:\a.mp3". If the text before
                        ' the first comma is not numeric, the whole parameter is the path, so
                        ' paths containing commas still work.
                        If FilePlay.Contains(",") Then
                            If IsNumeric(FilePlay.Substring(0, FilePlay.IndexOf(","))) Then
                                sFileNumber = FilePlay.Substring(0, FilePlay.IndexOf(","))
                                sPlayParam = FilePlay.Substring(FilePlay.IndexOf(",") + 1, FilePlay.Length - FilePlay.IndexOf(",") - 1)
                            Else
                                sPlayParam = FilePlay
                            End If
                        Else
                            sPlayParam = FilePlay
                        End If

                        ' A path that does not exist does nothing.
                        If File.Exists(sPlayParam) Then
                            Dim fi As New FileInfo(sPlayParam)
                            Dim ext As String = fi.Extension.ToLower
                            If ext = ".mp3" Then
                                ' MP3 files are not played here. The list index and
                                ' sCurrentTempFile are written to current.txt in the temp folder
                                ' as "number,tempfile", then PlayList.exe from the program folder
                                ' is started.
                                File.WriteAllText(sTempPath & "current.txt", sFileNumber & "," & sCurrentTempFile)
                                Dim prList As New Process()
                                prList.StartInfo.UseShellExecute = True
                                prList.StartInfo.RedirectStandardOutput = False
                                prList.StartInfo.FileName = sMyPath & "PlayList.exe"
                                prList.Start()
                            ElseIf ext = ".m3u" OrElse ext = ".wma" OrElse ext = ".wav" OrElse ext = ".m4a" Then
                                ' Playlists and the other audio formats go straight to PlayMp3,
                                ' and the video formats below go to PlayAvi.
                                PlayMp3(fi.FullName)
                            ElseIf ext = ".avi" _
                                        OrElse ext = ".flv" _
                                        OrElse ext = ".wmv" _
                                        OrElse ext = ".mov" _
                                        OrElse ext = ".mpeg" _
                                        OrElse ext = ".mpg" _
                                        OrElse ext = ".mp4" _
                                        OrElse ext = ".webm" _
                                        OrElse ext = ".ogg" _
                                        Then
                                PlayAvi(fi.FullName)
                            ElseIf ext = ".lnk" Then
                                ' Shortcut files are started through the shell.
                                Process.Start(sPlayParam)
                            ElseIf ext = ".txt" OrElse ext = ".rtf" Then
                                Dim sText As String = File.ReadAllText(fi.FullName)
                                ' Line breaks are removed from the text, so a file holding one
                                ' path with a trailing newline still matches an existing file. If
                                ' that file is an .mp3 it is played; any other text file is shown
                                ' as a document.
                                sText = sText.Replace(Environment.NewLine, "")
                                If File.Exists(sText) Then ' Wenn Text ein Dateiname ist, versuchen abzuspielen
                                    Dim tInfo As New FileInfo(sText)
                                    Select Case tInfo.Extension.ToLower
                                        Case Is = ".mp3"
                                            PlayMp3(sText)
                                        Case Else
                                            ShowFile(fi.FullName)
                                    End Select
                                Else
                                    ShowFile(fi.FullName)
                                End If
                            ElseIf ext = ".url" Then
                                ' GetUrlFile resolves the .url file, and its result is started
                                ' through the shell.
                                Process.Start(GetUrlFile(sPlayParam))
                            ElseIf ext = ".htm" OrElse ext = ".html" Then
                                GoFile(sPlayParam)
                            Else
                                ' Any other extension is reported.
                                MsgBox("Unbekannter Dateityp" & vbNewLine & vbNewLine & sPlayParam, MsgBoxStyle.Exclamation, "RUNFILE - main")
                            End If
                        End If

                    Case Is = "DOHELP"
                        GoHelp()

                    Case Is = "DOTEXTCOLOR"
                        Using dlgColor As New ColorDialog
                            If dlgColor.ShowDialog = DialogResult.OK Then
                                ' The chosen colour is stored as HTML colour text, and the checks
                                ' below compare it case-insensitively with "white" and "black".
                                Dim sNewColor As String = System.Drawing.ColorTranslator.ToHtml(dlgColor.Color)
                                SetValue("TextColor", sNewColor)
                                ' Keeps text and background from being the same of these two
                                ' colours. White text on a white background switches the
                                ' background to black, and black text on black switches it to
                                ' white.
                                If sNewColor.ToLower = "white" Then
                                    If GetValue("BackGroundColor").ToLower = "white" Then
                                        SetValue("BackGroundColor", "black")
                                    End If
                                ElseIf sNewColor.ToLower = "black" Then
                                    If GetValue("BackGroundColor").ToLower = "black" Then
                                        SetValue("BackGroundColor", "white")
                                    End If
                                End If
                            End If
                        End Using
                        RefreshFolder("Start")

                    Case Is = "DOCOLOR"
                        Using dlgColor As New ColorDialog
                            If dlgColor.ShowDialog = DialogResult.OK Then
                                Dim sNewColor As String = System.Drawing.ColorTranslator.ToHtml(dlgColor.Color)
                                ' A background colour replaces any background image by setting it
                                ' to "no". The text colour follows: black on "white", white on
                                ' every other colour.
                                SetValue("BackGroundColor", sNewColor)
                                SetValue("BackGroundImage", "no")
                                If sNewColor.ToLower = "white" Then
                                    SetValue("TextColor", "black")
                                Else
                                    SetValue("TextColor", "white")
                                End If
                            End If
                        End Using
                        RefreshFolder("Start")

                    Case Is = "DOIMAGE"
                        Using dlgImage As New OpenFileDialog
                            dlgImage.Filter = "jpg files (*.jpg)|*.jpg|png files (*.png)|*.png|All files (*.*)|*.*"
                            ' FilterIndex counts from 1, so 3 preselects the "All files" entry.
                            dlgImage.FilterIndex = 3
                            dlgImage.RestoreDirectory = True
                            If dlgImage.ShowDialog = DialogResult.OK Then
                                SetValue("BackGroundImage", dlgImage.FileName)
                            End If
                        End Using
                        ' The last search is restored before refreshing, whether or not an image
                        ' was chosen.
                        sCurrentSearch = GetValue("LastSearch")
                        RefreshFolder("Start")

                    Case Is = "DOCMD"
                        GoDir(GetValue("CurrentPath"))

                    Case Is = "GODIR"
                        GoDir("")

                    Case Is = "GOBACK"
                        GoDir(GetValue("CurrentPath"))

                    Case Is = "GOLAST"
                        sCurrentSearch = GetValue("LastSearch")
                        GoDir(GetValue("OldPath"))

                    Case Is = "DOCLOSEWINDOWS"
                        Dim p() As Process = System.Diagnostics.Process.GetProcesses()
                        For Each pr In p
                            ' Kills every process named mshta in any case, then reopens the start
                            ' view.
                            If String.Compare(pr.ProcessName, "mshta", True) = 0 Then
                                pr.Kill()
                            End If
                        Next
                        GoDir("Start")

                    Case Is = "DOROOTOPTIONS"
                        ' Root and start options both edit the program's own ini file; only the
                        ' mode passed to GoOptions differs.
                        GoOptions(sMyPath & sMyName & ".ini", "ROOT")

                    Case Is = "DOSTARTOPTIONS"
                        GoOptions(sMyPath & sMyName & ".ini", "START")

                    Case Is = "DONEWFILE?"
                        Dim sNewFile As String = InputBox("Name", "Neue Datei")
                        ' A name without a dot gets ".txt", and a name without a folder is created
                        ' relative to the current working directory. The file starts with an
                        ' [options] block and an empty [html] section, and is then opened in
                        ' notepad.exe.
                        If sNewFile.Length > 0 Then
                            If Not sNewFile.Contains(".") Then sNewFile = sNewFile & ".txt"
                            Dim writer As New StreamWriter(sNewFile, False, Encoding.UTF8)
                            Using writer
                                writer.WriteLine("[options]")
                                writer.WriteLine("BackGroundImage=None")
                                writer.WriteLine("Edit=True")
                                writer.WriteLine("Encoding=utf8")
                                writer.WriteLine("")
                                writer.WriteLine("[html]")
                                writer.Flush()
                            End Using
                            Dim pNotepad As New System.Diagnostics.Process()
                            pNotepad.StartInfo.UseShellExecute = True
                            pNotepad.StartInfo.RedirectStandardOutput = False
                            pNotepad.StartInfo.FileName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\notepad.exe"
                            pNotepad.StartInfo.Arguments = """" & sNewFile & """"
                            pNotepad.Start()
                        End If

                    Case Is = "DOSTOP"
                        ' Asks each vlc process to close its main window and kills it when
                        ' CloseMainWindow returns False, meaning the close request was not sent.
                        Dim procList = Process.GetProcesses
                        For Each pr In procList
                            If String.Compare(pr.ProcessName, "vlc", True) = 0 Then
                                If Not pr.CloseMainWindow Then pr.Kill()
                            End If
                        Next

                    Case Is = "DOOPTIONS"
                        ' Same flow as DOFOLDEROPTIONS, but for the stored CurrentPath, with white
                        ' text, protection "no", a refresh of "Start" and a half-second pause
                        ' before the options open.
                        Dim sOptionsFile As String = GetValue("CurrentPath") & "\options.ini"
                        Dim sOptionsTitle As String = GetValue("CurrentPath")
                        If sOptionsTitle.IndexOfAny({"\"c, "/"c}) >= 0 Then sOptionsTitle = sOptionsTitle.Substring(sOptionsTitle.LastIndexOfAny({"\"c, "/"c}) + 1, sOptionsTitle.Length - sOptionsTitle.LastIndexOfAny({"\"c, "/"c}) - 1)
                        If File.Exists(sOptionsFile) Then
                            GoOptions(sOptionsFile, "FOLDER")
                        Else
                            Try
                                If MsgBox("Sollen Optionen für diesen Ordner angelegt werden", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    WriteFolderOptions(sOptionsFile, sOptionsTitle, "default", "default", "white", "yes", "no", "no", "no", "no", "no", "no", "yes")
                                    RefreshFolder("Start")
                                    System.Threading.Thread.Sleep(500)
                                    GoOptions(sOptionsFile, "FOLDER")
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End If

                    Case Is = "DOADDSTARTFOLDER"
                        Dim sNewPath As String = ""
                        Using dlgFolder As New FolderBrowserDialog
                            If dlgFolder.ShowDialog = DialogResult.OK Then
                                sNewPath = dlgFolder.SelectedPath
                            End If
                        End Using
                        ' Cancel leaves sNewPath empty and the ini file untouched.
                        If sNewPath.Length > 0 Then
                            Dim sIniFile As String = sMyPath & sMyName & ".ini"
                            Dim sIniText As String = ""
                            If File.Exists(sIniFile) Then
                                sIniText = File.ReadAllText(sIniFile)
                            End If
                            ' Appends two lines to the ini text: "Display=" with the folder's last
                            ' segment, then the full path. For example, "D:\Music" adds
                            ' "Display=Music" and "D:\Music".
                            sIniText = sIniText & vbNewLine & "Display=" & sNewPath.Substring(sNewPath.LastIndexOfAny({"\"c, "/"c}) + 1, sNewPath.Length - sNewPath.LastIndexOfAny({"\"c, "/"c}) - 1) & vbNewLine & sNewPath
                            File.WriteAllText(sIniFile, sIniText)
                        End If

                        ' The start view is rebuilt whether or not a folder was added.
                        DeleteTempFile("Start")
                        GoDir("Start")

                    Case Else
                        ' Unknown keywords are shown together with the parameter, each between >
                        ' and < so stray spaces are visible.
                        MsgBox(">" & sFunction & "<" & vbNewLine & vbNewLine & ">" & sParam & "<", MsgBoxStyle.Exclamation, "Unbekannter Befehl - main")
                End Select
            End If

        Catch ex As Exception
            ' Any exception not handled inside a command ends here and is shown with the full
            ' joined command line.
            MsgBox(ex.Message & vbNewLine & vbNewLine & sInput, MsgBoxStyle.Critical, "Try Catch - main")
        End Try

        Return 0

    End Function

End Module
