' Builds the options page for a folder, drive, start or root view as an HTA document and starts
' the external programs used for images and media. GoOptions works out a folder path and reads
' key=value settings from the option file. It renders title, image, color and checkbox controls
' whose script handlers depend on the folder type, saves the markup as a .hta in the temp folder
' and opens it with mshta. Two helpers escape values before they go into script arguments and
' style attributes. The remaining routines hand a quoted path to Paint, Gimp or the VLC player.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Partial Module main

    ''' <summary>
    ''' sFolderType selects which controls and handlers appear. It is compared in upper case, so
    ''' "folder" and "FOLDER" behave alike. The module-level sFolderTitle is overwritten by the
    ''' first title entry read here.
    ''' </summary>
    Private Sub GoOptions(ByVal sOptionFileName As String, ByVal sFolderType As String)
        Dim sb As New StringBuilder
        Dim sIndexFolderPath As String = ""
        ' For a drive option file kept in sMyPath, the path is the file name turned into a drive
        ' root. For example, sMyPath & "d.ini" becomes "d", then "D:\".
        If (sOptionFileName.EndsWith("options.ini") = False) Then
            sIndexFolderPath = sOptionFileName.Replace(sMyPath, "")
            sIndexFolderPath = sIndexFolderPath.Replace(".ini", "").ToUpper & ":\"
        Else
            ' For an options.ini, the path is the containing directory without a trailing
            ' separator. For example, "C:\Data\options.ini" gives "C:\Data".
            sIndexFolderPath = sOptionFileName.Substring(0, sOptionFileName.LastIndexOfAny({"\"c, "/"c}))
        End If
        ' The path is escaped once here and then pasted unchanged into every handler call below.
        ' The same string feeds the title form, the color and image handlers, the checkboxes and
        ' the OK button.
        sIndexFolderPath = JsArg(sIndexFolderPath)

        WriteHeader(sb, sOptionFileName, New headerInfo("Ordneroptionen", "680,680", "normal", "no", "Silver", "black", "favicon.ico", "yes", "yes", "no"), True)
        sb.AppendLine("<body onLoad="& g &"AppStart()"& g &">")
        sb.AppendLine("<a name="& g &"#_top"& g &"></a>")
        sb.AppendLine("<h1>Optionen</h1>")
        sb.AppendLine("<p><a href="& g &"#"& g &" onClick="& g &"DoEditFile('" & JsArg(sOptionFileName) & "')"& g &">Optionen bearbeiten</a>")
        ' Only folder and drive option files offer a delete link; root and start options can only
        ' be edited.
        If sFolderType.ToUpper = "FOLDER" Or sFolderType.ToUpper = "DRIVE" Then
            sb.AppendLine("&nbsp;&nbsp;<a href="& g &"#"& g &" onClick="& g &"DoDeleteFile('" & JsArg(sOptionFileName) & "')"& g &">Optionen löschen</a>")
        End If
        sb.AppendLine("<hr />")

        ' These stay False when the option file does not exist. Any key the file omits also stays
        ' False, so such checkboxes render unchecked.
        Dim bProtectedMode As Boolean = False
        Dim bIndexDir As Boolean = False
        Dim bIndexFile As Boolean = False
        Dim bShowImages As Boolean = False

        If (File.Exists(sOptionFileName) = True) Then
            Dim sKey As String = ""
            Dim sValue As String = ""
            Dim sBgColor As String = ""
            Dim sBgImage As String = ""
            Dim sTextColor As String = ""
            ' Only the first title line counts; later title lines in the same file are ignored.
            Dim bFirstTitle As Boolean = True
            Dim aFileData() As String = System.IO.File.ReadAllLines(sOptionFileName)
            For Each sLine As String In aFileData
                ' A line without "=" keeps sKey and sValue from the previous line, so that pair is
                ' applied again. Lines before the first "=" leave the key empty, which the empty
                ' case below ignores.
                If (sLine.Contains("=") = True) Then
                    sKey = sLine.Substring(0, sLine.IndexOf("="))
                    sValue = sLine.Substring(sLine.IndexOf("=") + 1, sLine.Length - (sLine.IndexOf("=") + 1))
                End If
                ' Keys are matched case-insensitively. Because every assignment overwrites, the
                ' last matching line in the file wins, except for title.
                Select Case sKey.ToLower
                    Case "title"
                        If (bFirstTitle = True) Then
                            sFolderTitle = sValue
                            bFirstTitle = False
                        End If
                        Exit Select
                    Case "showimages"
                        bShowImages = GetBool(sValue)
                        Exit Select
                    Case "protected"
                        bProtectedMode = GetBool(sValue)
                        Exit Select
                    Case "backgroundcolor"
                        sBgColor = sValue
                        Exit Select
                    Case "backgroundimage"
                        ' Both "no" and "default" show the placeholder picture rather than a real
                        ' background.
                        Select Case sValue.ToLower
                            Case "no"
                                sBgImage = "nopic.png"
                                Exit Select
                            Case "default"
                                sBgImage = "nopic.png"
                                Exit Select
                            Case Else
                                sBgImage = sValue
                                Exit Select
                        End Select
                        Exit Select
                    Case "textcolor"
                        sTextColor = sValue
                        Exit Select
                    Case "indexdir"
                        bIndexDir = GetBool(sValue)
                        Exit Select
                    Case "indexfile"
                        bIndexFile = GetBool(sValue)
                        Exit Select
                    ' The root-only keys write into the same variables as the general ones. On a
                    ' root page, whichever of backgroundimage or rootbackgroundimage comes later
                    ' in the file decides the picture.
                    Case "rootbackgroundimage"
                        If (sFolderType.ToUpper = "ROOT") Then
                            Select Case sValue.ToLower
                                Case "no"
                                    sBgImage = "nopic.png"
                                    Exit Select
                                Case "default"
                                    sBgImage = "nopic.png"
                                    Exit Select
                                Case Else
                                    sBgImage = sValue
                                    Exit Select
                            End Select
                        End If
                        Exit Select
                    Case "rootbackgroundcolor"
                        If (sFolderType.ToUpper = "ROOT") Then
                            sBgColor = sValue
                        End If
                        Exit Select
                    Case "roottextcolor"
                        If (sFolderType.ToUpper = "ROOT") Then
                            sTextColor = sValue
                        End If
                        Exit Select
                    Case ""
                        Exit Select
                End Select
            Next

            ' The title form appears only for folders. Submitting passes the escaped path and the
            ' typed title, joined by "?", to DoFolderTitle.
            If (sFolderType.ToUpper = "FOLDER") Then
                sb.AppendLine("<form id="& g &"myForm"& g &" name="& g &"myForm"& g &" action="& g &""& g &" method="& g &"get"& g &" onSubmit="& g &"DoFolderTitle('" & sIndexFolderPath & "?'+myForm.Eingabe.value)" & g & ">")
                sb.AppendLine("Überschrift: <input style="& g &"font-size: 20px;"& g &" size="& g &"40"& g &" type="& g &"text"& g &" name="& g &"Eingabe"& g &" id="& g &"Eingabe"& g &" value="& g &"" & WebUtility.HtmlEncode(sFolderTitle) & ""& g &" onfocus="& g &"myForm.Eingabe.select()" & g & " />")
                sb.AppendLine("</form>")
            End If

            Dim sImageMethod As String = ""
            Dim sColorMethod As String = ""
            Dim sTextColorMethod As String = ""

            ' Each folder type maps to its own set of script handlers. Folder and drive handlers
            ' receive the escaped path. An unknown type leaves all three empty, so the links
            ' render with an empty onClick.
            Select Case sFolderType.ToUpper
                Case "ROOT"
                    sImageMethod = "DoRootImage()"
                    sColorMethod = "DoRootColor()"
                    sTextColorMethod = "DoRootTextColor()"
                Case "START"
                    sImageMethod = "DoImage()"
                    sColorMethod = "DoColor()"
                    sTextColorMethod = "DoTextColor()"
                Case "FOLDER","DRIVE"
                    sImageMethod = "DoFolderImage('" & sIndexFolderPath & "')"
                    sColorMethod = "DoFolderColor('" & sIndexFolderPath & "')"
                    sTextColorMethod = "DoFolderTextColor('" & sIndexFolderPath & "')"
                Case Else
            End Select
            sb.AppendLine("<table width="& g &"80%"& g &" border="& g &"0"& g &">")
            sb.AppendLine("<tr>")
            sb.AppendLine("<td>")
            ' The image path goes into the src attribute only HTML-encoded, not through JsArg,
            ' because it is not a script argument.
            sb.AppendLine("<a href="& g &"#@"& g &" onClick="& g &"" & sImageMethod & ""& g &"><img src="& g &"" & WebUtility.HtmlEncode(sBgImage) & ""& g &" width="& g &"250px"& g &" border="& g &"0px"& g &" /></a>")
            sb.AppendLine("</td>")
            sb.AppendLine("<td>")
            sb.AppendLine("<table border="& g &"0"& g &">")
            sb.AppendLine("<tr>")
            sb.AppendLine("<td>")
            sb.AppendLine("<table border="& g &"0"& g &">")
            sb.AppendLine("<tr>")
            sb.AppendLine("<td>")
            sb.AppendLine("<a href="& g &"#@"& g &" onClick="& g &"" & sTextColorMethod & ""& g &">Textfarbe</a>")
            sb.AppendLine("</td>")
            sb.AppendLine("<td><a href="& g &"#@"& g &" onClick="& g &"" & sTextColorMethod & ""& g &">")
            ' An unrecognized or empty color value becomes an empty CSS value, so the swatch shows
            ' no background color.
            sb.AppendLine("<div style="& g &"float: left; width: 30px; height: 30px; background-color: " & CssColor(sTextColor) & ";"& g &" >")
            sb.AppendLine("</div></a>")
            sb.AppendLine("</td>")
            sb.AppendLine("</tr>")
            sb.AppendLine("</table>")
            sb.AppendLine("</td>")
            sb.AppendLine("</tr>")
            sb.AppendLine("<tr>")
            sb.AppendLine("<td>")
            sb.AppendLine("<table border="& g &"0"& g &">")
            sb.AppendLine("<tr>")
            sb.AppendLine("<td>")
            sb.AppendLine("<a href="& g &"#@"& g &" onClick="& g &"" & sColorMethod & ""& g &">Hintergrundfarbe</a>")
            sb.AppendLine("</td>")
            sb.AppendLine("<td><a href="& g &"#@"& g &" onClick="& g &"" & sColorMethod & ""& g &">")
            sb.AppendLine("<div style="& g &"float: left; width: 30px; height: 30px; background-color: " & CssColor(sBgColor) & ";"& g &" >")
            sb.AppendLine("</div></a>")
            sb.AppendLine("</a>")
            sb.AppendLine("</td>")
            sb.AppendLine("</tr>")
            sb.AppendLine("</table>")
            sb.AppendLine("</td>")
            sb.AppendLine("</tr>")


            ' The editor links appear only when the background image exists. A relative value such
            ' as nopic.png is checked against the current working directory.
            If File.Exists(sBgImage) Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>")

                Dim sGimpPath As String
                ' The Gimp link is offered only when the configured Gimp path points to an
                ' existing file. The Paint link is always shown alongside it.
                sGimpPath = GetValue("Gimp")

                If File.Exists(sGimpPath) Then
                    sb.AppendLine("<a href="& g &"#@"& g &" onClick="& g &"DoGimp('" & JsArg(sBgImage) & "')"& g &">Gimp</a>&nbsp;")
                End If
                sb.AppendLine("<a href="& g &"#@"& g &" onClick="& g &"DoPaint('" & JsArg(sBgImage) & "')"& g &">Paint</a>")

                sb.AppendLine("</td>")
                sb.AppendLine("</tr>")

                sb.AppendLine("<tr>")
                sb.AppendLine("<td>")
                sb.AppendLine("<p class="& g &"small"& g &">Bildgrösse 1024x768</p>")
                sb.AppendLine("</td>")
                sb.AppendLine("</tr>")

            End If

            sb.AppendLine("</table>")
            sb.AppendLine("</td>")
            sb.AppendLine("</tr>")
            sb.AppendLine("</table>")

        Else
            sb.AppendLine("<h1>Datei nicht gefunden...</h1>")
        End If

        sb.AppendLine("<hr />")


        ' The lower section differs by type. Root, drive and start get only a heading, folder gets
        ' the index, image and protection checkboxes plus an OK button, and any other type gets
        ' nothing.
        Select Case sFolderType.ToUpper
            Case "ROOT"
                sb.AppendLine("<h3>Root Optionen</h3>")
            Case "DRIVE"
                sb.AppendLine("<h3>Laufwerk Optionen</h3>")
            Case "START"
                sb.AppendLine("<h3>Start Optionen</h3>")
            Case "FOLDER"
                sb.AppendLine("<form>")
                sb.AppendLine("<table width="& g &"90%"& g &" border=0"& g &">")
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>")
                sb.AppendLine("<p><label for="& g &"IndexDir"& g &">Index für Ordner</label>")
                ' Each checkbox starts in the state read from the file. Its click handler receives
                ' only the folder path, not the new state.
                If (bIndexDir = True) Then
                    sb.AppendLine("<input onclick="& g &"ChangeIndexDir('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"IndexDir"& g &" value="& g &" name="& g &"IndexDir"& g &" checked></p>")
                Else
                    sb.AppendLine("<input onclick="& g &"ChangeIndexDir('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"IndexDir"& g &" value="& g &" name="& g &"IndexDir"& g &"></p>")
                End If
                sb.AppendLine("<p><label for="& g &"IndexFile"& g &">Index für Dateien</label>")
                If (bIndexFile = True) Then
                    sb.AppendLine("<input onclick="& g &"ChangeIndexFile('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"IndexFile"& g &" value="& g &" name="& g &"IndexFile"& g &" checked></p>")
                Else
                    sb.AppendLine("<input onclick="& g &"ChangeIndexFile('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"IndexFile"& g &" value="& g &" name="& g &"IndexFile"& g &"></p>")
                End If
                sb.AppendLine("</td>")
                sb.AppendLine("<td>")
                sb.AppendLine("<p><label for="& g &"ShowImages"& g &">Bilder anzeigen</label>")
                If (bShowImages = True) Then
                    sb.AppendLine("<input onclick="& g &"ChangeShowImages('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"ShowImages"& g &" value="& g &" name="& g &"ShowImages"& g &" checked></p>")
                Else
                    sb.AppendLine("<input onclick="& g &"ChangeShowImages('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"ShowImages"& g &" value="& g &" name="& g &"ShowImages"& g &"></p>")
                End If
                sb.AppendLine("<p><label for="& g &"FolderProtected"& g &">Geschützter Ordner</label>")
                If (bProtectedMode = True) Then
                    sb.AppendLine("<input onclick="& g &"ChangeProtected('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"FolderProtected"& g &" value="& g &" name="& g &"FolderProtected"& g &" checked></p>")
                Else
                    sb.AppendLine("<input onclick="& g &"ChangeProtected('" & sIndexFolderPath & "')"& g &" type="& g &"checkbox"& g &" id="& g &"FolderProtected"& g &" value="& g &" name="& g &"FolderProtected"& g &"></p>")
                End If
                sb.AppendLine("</td>")
                sb.AppendLine("</tr>")
                sb.AppendLine("</table>")
                sb.AppendLine("</form>")

                sb.AppendLine("<hr />")

                sb.AppendLine("<form>")
                ' The OK button sends the folder path and the current title field, joined by "?",
                ' just as the title form does.
                sb.AppendLine("<input type="& g &"button"& g &" style="& g &"font-size: 20px;"& g &" value="& g &"         OK         "& g &" onClick="& g &"DoOptionsOk('" & sIndexFolderPath & "?'+myForm.Eingabe.value)" & g & " >")
                sb.AppendLine("</form>")

        End Select

        sb.AppendLine("</BODY>")
        sb.AppendLine("</HTML>")

        ' The page file is named after the running executable. For example, "FileViewer.exe"
        ' yields sTempPath & "FileViewer.hta", so each call replaces the previous page.
        Dim sFileName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim sTmpFileName As String = sTempPath & sFileName.Substring(0, sFileName.LastIndexOf(".")) & ".hta"
        ' FileMode.Create truncates an existing file, so the seek to the end still starts writing
        ' at position zero.
        Using sw As StreamWriter = New StreamWriter(New FileStream(sTmpFileName, FileMode.Create, FileAccess.Write))
            sw.BaseStream.Seek(0, SeekOrigin.End)
            sw.Write(sb.ToString)
            sw.Close()
        End Using

        ' mshta is started only if the write produced the file. There is no wait for it to close.
        If (File.Exists(sTmpFileName) = True) Then
            Dim MyProcess As Process = New Process
            With MyProcess.StartInfo
                ' mshta shows the .hta, as for the folder pages. Output redirection must stay off,
                ' because it cannot be combined with shell execute.
                .UseShellExecute = True
                .RedirectStandardOutput = False
                .FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\mshta.exe"
                .Arguments = Chr(34) & sTmpFileName & Chr(34)
            End With
            MyProcess.Start()
        End If

    End Sub

    Private Function JsArg(ByVal sValue As String) As String
        Return WebUtility.HtmlEncode(sValue.Replace("\", "\\").Replace("'", "\u0027"))
    End Function

    Private Function CssColor(ByVal sValue As String) As String
        ' Accepts only a hex color of 3 to 8 digits, a plain color name, or an rgb/rgba/hsl/hsla
        ' call with digits, dots, commas, percent signs and spaces. "#ff0000", "Silver" and
        ' "rgb(1, 2, 3)" pass trimmed. "red;x" and the empty string return "".
        If Regex.IsMatch(sValue.Trim(), "^(#[0-9A-Fa-f]{3,8}|[A-Za-z]+|(rgb|rgba|hsl|hsla)\([0-9.,%\s]*\))$") Then
            Return sValue.Trim()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Starts Paint from the Windows system folder. The path is wrapped in double quotes so names
    ''' containing spaces arrive as one argument.
    ''' </summary>
    Private Sub OpenPaint(ByVal sFileName As String)
        Dim MyProcess As Process = New Process
        With MyProcess.StartInfo
            .UseShellExecute = True
            .RedirectStandardOutput = False
            .FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\mspaint.exe"
            .Arguments = """" & sFileName & """"
        End With
        MyProcess.Start()

    End Sub

    Private Sub OpenGimp(ByVal sFileName As String)
        ' Does nothing when the image file does not exist.
        If File.Exists(sFileName) Then
            Dim MyProcess As Process = New Process
            With MyProcess.StartInfo
                .UseShellExecute = True
                .RedirectStandardOutput = False
                Dim sGimpExe As String = ""
                sGimpExe = GetValue("gimp")
                ' If the stored Gimp path is missing or stale, the user is asked for the
                ' executable. A chosen file is saved with SetValue, so later calls skip the
                ' dialog.
                If (File.Exists(sGimpExe) = False) Then
                    Using dlgGimp As New OpenFileDialog
                        dlgGimp.Title = "Pfad zum Programm Gimp eingeben"
                        dlgGimp.ShowDialog()
                        If (dlgGimp.FileName.Length > 0) Then
                            SetValue("gimp", dlgGimp.FileName)
                            sGimpExe = dlgGimp.FileName
                        End If
                    End Using
                End If
                ' If the dialog was cancelled, the file name stays empty and the check fails, so
                ' no process is started.
                If (File.Exists(sGimpExe) = True) Then
                    .FileName = sGimpExe
                    .Arguments = """" & sFileName & """"
                    MyProcess.Start()
                End If
            End With
            
        End If

    End Sub

    ''' <summary>
    ''' The process is kept in the module-level VlcProcess, replacing any earlier reference. Nothing
    ''' starts if the file does not exist.
    ''' </summary>
    Private Sub PlayMp3(ByVal sFileName As String)
        If System.IO.File.Exists(sFileName) = True Then
            VlcProcess = New Process
            With VlcProcess.StartInfo
                .UseShellExecute = True
                .RedirectStandardOutput = False
                .FileName = sVlcPlayer
                ' --one-instance asks VLC to hand the file to an already running player instead of
                ' opening a new window.
                .Arguments = "--one-instance """ & sFileName & """"
            End With
            VlcProcess.Start()
        End If
    End Sub


    ''' <summary>
    ''' Passes a whole directory to VLC, which plays its contents. The process object is local,
    ''' unlike in PlayMp3.
    ''' </summary>
    Private Sub PlayFolder(ByVal sDirName As String)
        If Directory.Exists(sDirName) Then
            Dim MyProcess As Process = New Process
            With MyProcess.StartInfo
                .UseShellExecute = True
                .RedirectStandardOutput = False
                .FileName = sVlcPlayer
                .Arguments = "--one-instance """ & sDirName & """"
            End With
            MyProcess.Start()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the two routines above, this one omits --one-instance. Each video is passed to the
    ''' player without asking it to reuse a running instance.
    ''' </summary>
    Private Sub PlayAvi(ByVal sFileName As String)
        If System.IO.File.Exists(sFileName) = True Then
            Dim MyProcess As Process = New Process
            With MyProcess.StartInfo
                .UseShellExecute = True
                .RedirectStandardOutput = False
                .FileName = sVlcPlayer
                .Arguments = """" & sFileName & """"
            End With
            MyProcess.Start()
        End If
    End Sub

End Module
