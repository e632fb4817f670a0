Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics
Imports System.Text.Encoding
Imports Microsoft.Win32

Partial Module main

    ''' <summary>
    ''' Builds a complete HTML page for one file in a StringBuilder, writes it to a temporary HTA
    ''' file and opens that file with mshta.exe. The page has action links whose onClick handlers
    ''' receive the escaped full path, an info block with path, size and dates, and a content block
    ''' chosen by extension. The file must exist, because FileInfo.Length throws for a missing file.
    ''' </summary>
    Private Sub ShowFile(ByVal sFileName As String)

        Dim f As IO.FileInfo

        Dim sHTAFile As String
        Dim fs As FileStream
        Dim sw As StreamWriter
        Dim sb As Text.StringBuilder
        Dim sExt As String
        Dim sContent As String

        Dim sPicture As String

        Dim sGimp As String

        ' The HTA path is fixed per program name, so every call overwrites the same page rather
        ' than creating a new one.
        sHTAFile = sTempPath & sMyName & ".hta"

        fs = New FileStream(sHTAFile, FileMode.Create, FileAccess.Write)

        sPicture = "<img src=" & g & "tb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & ">"
        sw = New StreamWriter(fs)
        sb = New System.Text.StringBuilder

        ' FileMode.Create has already truncated the file, so seeking to the end leaves the
        ' position at zero and the new page replaces the old one completely.
        sw.BaseStream.Seek(0, SeekOrigin.End)

        ' An extension counts only if the last dot comes after the last slash or backslash. For
        ' example, "C:\a.b\file" has its dot at index 4 and its backslash at index 6, so sExt is
        ' "". "C:\x\pic.PNG" gives ".PNG", and every later comparison lowercases it.
        If sFileName.LastIndexOf(".") > sFileName.LastIndexOfAny({"\"c, "/"c}) Then
            sExt = sFileName.Substring(sFileName.LastIndexOf("."), sFileName.Length - sFileName.LastIndexOf("."))
        Else
            sExt = ""
        End If

        ' default Ordnereinstellungen
        sFolderBackGroundColor = "white"
        ' These module-level colours are reset on every call, and WriteRoot reads
        ' sFolderBackGroundColor to choose its drive icon.
        sFolderTextColor = "black"

        WriteHeader(sb, sFileName, _
                New headerInfo(sFolderTitle, "1024,768", "normal", sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, "favicon.ico", "yes", "yes", "yes"), True)

        sb.AppendLine("<body onLoad=" & g & "AppStart()" & g & ">")
        sb.AppendLine("<a name=" & g & "#_top" & g & "></a>")
        ' The heading shows only the part after the last separator, but the link passes the full
        ' path back to the page script.
        sb.AppendLine("<h1><a href=" & g & "#" & g & " onClick=" & g & "DoShowFileClose('" & EscapeScriptString(sFileName) & "')" & g & " title=" & g & "Aktualisieren" & g & ">" & System.Net.WebUtility.HtmlEncode(sFileName.Substring(sFileName.LastIndexOfAny({"\"c, "/"c}) + 1, sFileName.Length - sFileName.LastIndexOfAny({"\"c, "/"c}) - 1)) & "</a></h1>")


        sContent = ""

        ' .sys and .ini files get no action links, only the info and content sections.
        If sExt.ToLower <> ".sys" And sExt.ToLower <> ".ini" Then
            sb.AppendLine("<p>")

            ' Datei anzeigen
            Select Case sExt.ToLower
                ' The open action depends on the extension: .rtf goes through RunProcess, .txt
                ' through the editor handler DoEditFile, and every other type through RunFile.
                Case ".rtf"
                    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "RunProcess('" & EscapeScriptString(sFileName) & "')" & g & ">Öffnen</a>")
                Case ".txt"
                    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoEditFile('" & EscapeScriptString(sFileName) & "')" & g & ">Öffnen</a>")
                Case Else
                    sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "RunFile('" & EscapeScriptString(sFileName) & "')" & g & ">Öffnen</a>&nbsp;")
            End Select


            ' Datei verschieben
            sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "DoMoveFile('" & EscapeScriptString(sFileName) & "')" & g & ">Verschieben</a>")

            ' Datei kopieren
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoCopyFile('" & EscapeScriptString(sFileName) & "')" & g & ">Kopieren</a>")

            Select Case sExt.ToLower
                Case ".txt"
                    ' Dateiinhalt lesen
                    sContent = System.IO.File.ReadAllText(sFileName, System.Text.Encoding.UTF8)

                    ' Ordnerverknüpfungen ergänzen
                    If System.IO.File.Exists(sContent.Replace(Environment.NewLine, "")) Then
                        sContent = sContent.Replace(Environment.NewLine, "")
                        sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "DoShowFile('" & EscapeScriptString(sContent) & "')" & g & ">Verknüpfung</a>")
                    ElseIf Not System.IO.Directory.Exists(sContent) Then
                        sContent = ""
                    End If

                Case ".jpg", ".png", ".bmp"

                    ' The Gimp link appears only if the stored "Gimp" setting points to an
                    ' existing file, while Paint is always offered for these three image types.
                    sGimp = GetValue("Gimp")
                    If System.IO.File.Exists(sGimp) Then
                        sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoGimp('" & EscapeScriptString(sFileName) & "')" & g & ">Gimp</a>")
                    End If

                    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoPaint('" & EscapeScriptString(sFileName) & "')" & g & ">Paint</a>")

                Case ".lnk", ".exe", ".bat", ".htm", ".html", ".css", ".php", ".js"
                    ' do nothing

                Case ""
                    ' do nothing
            End Select

            ' Datei umbenennen
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoRenameFile('" & EscapeScriptString(sFileName) & "')" & g & ">Umbenennen</a>")

            ' Datei löschen
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoDeleteFile('" & EscapeScriptString(sFileName) & "')" & g & ">Löschen</a>")


            ' sContent can be non-empty here only through the .txt branch above. A file target
            ' already has its link, so only a directory target adds the "Ordner Öffnen" link.
            If sContent.Length > 0 Then

                ' Dateiverknüpfung
                sContent = sContent.Replace(Environment.NewLine, "")
                If System.IO.File.Exists(sContent) Then
                    ' do nothing
                ElseIf System.IO.Directory.Exists(sContent) Then
                    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & EscapeScriptString(sContent) & "')" & g & ">Ordner Öffnen</a>")
                End If

            End If


            ' Explorer
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & EscapeScriptString(sFileName) & "')" & g & ">Explorer</a>")

            sb.AppendLine("</p>")

        End If

        sb.AppendLine("<hr />")

        ' Datei Information
        sb.AppendLine("<h2>Info</h2>")

        ' The FileInfo is created only here, after the action links, so the info block always
        ' describes the original file even when a .txt points elsewhere.
        f = New IO.FileInfo(sFileName)
        sb.AppendLine("<h3>" & System.Net.WebUtility.HtmlEncode(f.FullName) & "</h3>")
        sb.AppendLine("<h3>" & MakeNiceSize(f.Length, "auto") & "</h3>")
        sb.AppendLine("<h3>erstellt am:&nbsp;&nbsp;&nbsp;&nbsp;" & f.CreationTime & "</h3>")
        sb.AppendLine("<h3>geändert am: " & f.LastWriteTime & "</h3>")

        sb.AppendLine("<hr />")

        ' Datei Inhalt
        sb.AppendLine("<h2>Inhalt</h2>")

        ' .gif is shown inline, but unlike the other three image types it gets no Gimp or Paint
        ' link above.
        Select Case sExt.ToLower

            ' Bitmap
            Case ".jpg", ".png", ".bmp", ".gif"
                sb.AppendLine("<div align=" & g & "center" & g & ">")
                sb.AppendLine("<img src=" & g & System.Net.WebUtility.HtmlEncode(sFileName) & g & " border=" & g & "0" & g & " width=" & g & "90%" & g & " title=" & g & System.Net.WebUtility.HtmlEncode(sExt) & g & "  />")
                sb.AppendLine("</div>")

            ' Textdatei
            ' Webseite
            Case ".ini", ".txt", ".url", _
                    ".bat", ".htm", ".html", ".css", ".php", ".js", ".website", ".lrc", ".log", ".ini", ".css", ".php", ".vbs", ".as", ".xml", _
                    ".rtf"

                ' Dateiinhalt lesen
                sContent = System.IO.File.ReadAllText(sFileName, System.Text.Encoding.UTF8)
                ' The ampersand is replaced first, so that the ampersands introduced by the two
                ' later replacements are not escaped again.
                sContent = sContent.Replace("&", "&amp;")
                sContent = sContent.Replace("<", "&lt")
                sContent = sContent.Replace(">", "&gt")
                sb.AppendLine("<pre>" & sContent & "</pre>")

            ' Any extension not listed, including an empty one, shows only a placeholder, so
            ' binary files are never read.
            Case Else
                sb.AppendLine("<pre>Binäre Daten</pre>")

        End Select

        sb.AppendLine("<hr />")

        ' Backbutton
        sb.AppendLine("<a href=" & g & "#_top" & g & ">" & sPicture & "</a>")

        ' Closing the writer flushes the text and also closes the underlying FileStream; without
        ' it the HTA could be empty when mshta reads it.
        sw.Write(sb.ToString)
        sw.Close()
        sw.Dispose()

        If File.Exists(sHTAFile) = True Then
            ' dateiinhalt im webbrowser anzeigen!
            Dim p As New System.Diagnostics.Process()

            p.StartInfo.UseShellExecute = True
            p.StartInfo.RedirectStandardOutput = False
            ' mshta.exe is taken from the Windows system folder, and the quotes around the
            ' argument keep paths with spaces together.
            p.StartInfo.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\mshta.exe"
            p.StartInfo.Arguments = Chr(34) & sHTAFile & Chr(34)
            p.Start()

        End If

    End Sub


    ' Text als Inhalt eines Script-Strings in einem HTML-Attribut schreiben
    Private Function EscapeScriptString(ByVal s As String) As String
        Dim r As New System.Text.StringBuilder
        For Each c As Char In s
            If Char.IsLetterOrDigit(c) Then
                r.Append(c)
            Else
                ' Characters outside the basic plane arrive as two UTF-16 chars, so each half is
                ' escaped separately and the script string joins them again.
                r.Append("\u" & System.Convert.ToInt32(c).ToString("X4"))
            End If
        Next
        Return r.ToString()
    End Function

    ''' <summary>
    ''' Appends the drive overview page (Start and Optionen links, computer name, one table row per
    ''' drive, help link) to the caller's builder. It writes no file of its own.
    ''' </summary>
    Private Sub WriteRoot(ByRef sb As System.Text.StringBuilder)
        Dim sFolder As String = ""

        Dim sFree As String
        Dim d As System.IO.DriveInfo

        ' Uses the dark icon on a white background and the light icon on any other colour, based
        ' on the colour last set by ShowFile or elsewhere.
        If (sFolderBackGroundColor.ToLower = "white") Then
            sFolder = "<img src=" & g & "driveb.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Ordner" & g & ">"
        Else
            sFolder = "<img src=" & g & "drivew.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Ordner" & g & ">"
        End If

        ' alten Pfad löschen
        SetValue("OldPath", "")

        sb.AppendLine("<h2>")
        sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('Start')" & g & ">Start</a>")

        sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoRootOptions()" & g & ">Optionen</a>")
        sb.AppendLine("</h2>")

        sb.AppendLine("<h1>" & My.Computer.Name & "</h1>")

        sb.AppendLine("<table align=" & g & "center" & g & " width=" & g & "80%" & g & " border=" & g & "0" & g & ">")

        For Each d In System.IO.DriveInfo.GetDrives()
            ' Drives whose root directory does not exist, such as an empty card reader, are
            ' skipped entirely.
            If System.IO.Directory.Exists(d.Name) Then

                sFree = ""
                Try
                    ' Free space is read in its own Try, so a drive that cannot report it still
                    ' gets a row with an empty value.
                    sFree = MakeNiceSize(d.AvailableFreeSpace, "auto").Replace(" ", "&nbsp;")
                Catch
                    ' fehler abfangen
                End Try

                Try

                    sb.AppendLine("<tr>")

                    sb.AppendLine("<td width=" & g & "" & g & ">")

                    sb.AppendLine("<h2><a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(d.Name) & "')" & g & ">")

                    ' The drive name "C:\" is shown as "C:", and the volume label is HTML-encoded.
                    sb.AppendLine(sFolder & System.Net.WebUtility.HtmlEncode(d.VolumeLabel) & "&nbsp;(" & d.Name.Replace("\", "") & ")</a></h2>")

                    sb.AppendLine("</td>")

                    sb.AppendLine("<td width=" & g & "40%" & g & " align=" & g & "right" & g & ">")

                    ' übrig
                    sb.AppendLine("<p>" & sFree & "&nbsp;Frei</p>")

                    sb.AppendLine("</td>")

                    sb.AppendLine("</tr>")

                Catch ex As Exception
                    ' If building a row fails, error rows with the exception message are appended
                    ' after any part of that row already written, and the loop continues with the
                    ' next drive.
                    sb.AppendLine("<tr><td><h1>Error</h1></td></tr>")
                    sb.AppendLine("<tr><td><pre>" & ex.Message & "</pre></td></tr>")
                End Try

            End If

        Next
        sb.AppendLine("</table>")

        sb.AppendLine("<hr />")

        ' Hilfeknopf
        sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "DoHelp()" & g & ">Hilfe</a>")

    End Sub


End Module
