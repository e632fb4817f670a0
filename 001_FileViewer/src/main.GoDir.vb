Option Strict On

Imports System
Imports System.IO
Imports System.Media
Imports System.Text
Imports System.Diagnostics


Partial Module main



    ''' <summary>
    ''' GoDir builds a complete HTA page for one location, writes it and a listing file to disk, and
    ''' then opens the page with mshta. The argument picks the mode. An empty string gives the root
    ''' view, and "start" in any case gives the start page. A path ending in a backslash is treated
    ''' as a drive root, and any other path as a folder. Page state lives in module-level fields
    ''' (title, colours, flags, sCurrentSearch) that the helper writers read and set, so these
    ''' fields must be filled before WriteHeader and the listing writers run.
    ''' </summary>
    Private Sub GoDir(ByVal sPath As String)
        Try

            ' Only real paths are checked here, not the empty root or "start". A missing directory
            ' that is an existing file goes to GoOptions with "DRIVE", and nothing is rendered
            ' here. Any other missing path falls back to the root view. That recursion stops after
            ' one level, because the empty path skips this check.
            If sPath <> "" And sPath.ToLower <> "start" Then
                If Not Directory.Exists(sPath) Then
                    If File.Exists(sPath) Then
                        GoOptions(sPath, "DRIVE")
                        Exit Sub
                    End If
                    GoDir("")
                    Exit Sub
                End If
            End If

            ' The page goes to the temp folder under the program name with an .hta extension, so
            ' each call overwrites the page from the previous call.
            Dim sOutputPath As String = sTempPath + sMyName + ".hta"
            Dim sInitPath As String = sMyPath + sMyName + ".ini"
            ' sAll collects the HTML page. sListAll collects the plain listing text that
            ' WriteFolder or WriteSuche add and that is saved to sFolderFileListFile near the end.
            Dim sAll As New StringBuilder
            Dim sListAll As New StringBuilder

            sFolderTitle = sPath
            ' bOptionFile records whether an ini settings file was loaded for this location. Later
            ' it controls the title, the options link target, the back, random and stop links, and
            ' the delete link.
            Dim bOptionFile As Boolean = False

            If sPath.Length = 0 Then
                'Root
                sFolderTitle = "@ Root"
                sFolderBackgroundImage = GetValue("RootBackGroundImage")
                sFolderBackGroundColor = GetValue("RootBackGroundColor")
                sFolderTextColor = GetValue("RootTextColor")
            ElseIf sPath.ToLower = "start" Then
                'Start
                GetFolderInfo(sInitPath)
                sFolderTitle = GetValue("title")
            Else
                ' Verzeichnis
                If sPath.EndsWith("\") Then
                    ' For a drive root the ini name comes from lowercasing the path and removing
                    ' ":\". For example, "D:\" becomes "d", and the file checked is sMyPath +
                    ' "d.ini".
                    If File.Exists(sMyPath + sPath.ToLower.Replace(":\", "") + ".ini") Then
                        GetFolderInfo(sMyPath + sPath.ToLower.Replace(":\", "") + ".ini")
                        bOptionFile = True
                    Else
                        ' With no drive ini, the index, play and hide-up flags are cleared so
                        ' settings from an earlier page do not carry over. A dark default style is
                        ' used, titled with the volume label.
                        bFolderIndexDir = False
                        bFolderPlay = False
                        bFolderHideDirUp = False

                        Dim di As New System.IO.DriveInfo(sPath)
                        sFolderTitle = di.VolumeLabel
                        sFolderBackgroundImage = "no"
                        sFolderBackGroundColor = "#333333"
                        sFolderTextColor = "white"
                    End If
                Else
                    ' options.ini vorhanden
                    If File.Exists(sPath + "\options.ini") Then
                        ' A folder's own options.ini takes priority. A path that exists as a file
                        ' gets the dark default style, and every other folder lets
                        ' SearchFolderOptions set the style fields.
                        GetFolderInfo(sPath + "\options.ini")
                        bOptionFile = True
                    ElseIf File.Exists(sPath) Then
                        sFolderBackgroundImage = "no"
                        sFolderBackGroundColor = "#333333"
                        sFolderTextColor = "white"
                    Else
                        SearchFolderOptions(sPath)
                    End If
                End If
            End If

            Dim sSearchIcon As String = ""
            Dim sTopIcon As String = ""
            ' The icon set depends on the colours. A white background or black text selects the
            ' "b" images (sb, tb, upb, dirb), and anything else selects the "w" images. sIconUp
            ' and sIconDir are module fields, so other writers can use the same images.
            If sFolderBackGroundColor.ToLower = "white" Then
                sSearchIcon = "<img src=" & Chr(34) & "sb.png" & Chr(34) & " width=" & Chr(34) & "30" & Chr(34) & " height=" & Chr(34) & "30" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & ">"
                sTopIcon = "<img src=" & Chr(34) & "tb.png" & Chr(34) & " width=" & Chr(34) & "25" & Chr(34) & " height=" & Chr(34) & "25" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & ">"
                sIconUp = "<img src=" & Chr(34) & "upb.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Übergeordnetes Verzeichnis" & Chr(34) & ">"
                sIconDir = "<img src=" & Chr(34) & "dirb.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Ordner" & Chr(34) & ">"
            ElseIf sFolderTextColor.ToLower = "black" Then
                sSearchIcon = "<img src=" & Chr(34) & "sb.png" & Chr(34) & " width=" & Chr(34) & "30" & Chr(34) & " height=" & Chr(34) & "30" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & ">"
                sTopIcon = "<img src=" & Chr(34) & "tb.png" & Chr(34) & " width=" & Chr(34) & "25" & Chr(34) & " height=" & Chr(34) & "25" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & ">"
                sIconUp = "<img src=" & Chr(34) & "upb.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Übergeordnetes Verzeichnis" & Chr(34) & ">"
                sIconDir = "<img src=" & Chr(34) & "dirb.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Ordner" & Chr(34) & ">"
            Else
                sSearchIcon = "<img src=" & Chr(34) & "sw.png" & Chr(34) & " width=" & Chr(34) & "30" & Chr(34) & " height=" & Chr(34) & "30" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & ">"
                sTopIcon = "<img src=" & Chr(34) & "tw.png" & Chr(34) & " width=" & Chr(34) & "25" & Chr(34) & " height=" & Chr(34) & "25" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & ">"
                sIconUp = "<img src=" & Chr(34) & "upw.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Übergeordnetes Verzeichnis" & Chr(34) & ">"
                sIconDir = "<img src=" & Chr(34) & "dirw.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Ordner" & Chr(34) & ">"
            End If

            ' When background and text colour are the same string, the text would be invisible. In
            ' that case a white background written as "white", "#fff" or "#ffffff" gets black
            ' text, and any other matching pair gets white text. The equality test is
            ' case-sensitive, so "White" and "white" are not treated as equal.
            If sFolderBackGroundColor = sFolderTextColor Then
                If sFolderBackGroundColor.ToLower = "white" Or sFolderBackGroundColor.ToLower = "#fff" Or sFolderBackGroundColor.ToLower = "#ffffff" Then
                    sFolderTextColor = "black"
                Else
                    sFolderTextColor = "white"
                End If
            End If
            ' The header is written only after the colour correction above, so it carries the
            ' final text colour.
            WriteHeader(sAll, sPath, New headerInfo(sFolderTitle, "1024,768", "normal", sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, "favicon.ico", "yes", "yes", "no"), True)
            sAll.AppendLine("<body onLoad=" & Chr(34) & "AppStart()" & Chr(34) & ">")

            ' This anchor is the target of the top icon link in the footer.
            sAll.AppendLine("<a name=" & Chr(34) & "#_top" & Chr(34) & "></a>")
            ' With an ini loaded, the ini's title is kept unless it is empty, and then the path is
            ' used. Without an ini, a drive root shows its volume label plus the uppercased path
            ' with backslashes removed. For example, label "Data" and path "d:\" give "Data (D:)".
            ' An empty label, or a plain folder, shows the path itself.
            If bOptionFile = True Then
                If sFolderTitle = "" Then sFolderTitle = sPath
            Else
                If sPath.Length > 0 Then
                    If sPath <> "Start" Then
                        If sPath.EndsWith("\") Then
                            Dim di As New System.IO.DriveInfo(sPath)
                            If di.VolumeLabel.Length > 0 Then
                                sFolderTitle = di.VolumeLabel + " (" + sPath.ToUpper.Replace("\", "") + ")"
                            Else
                                sFolderTitle = sPath
                            End If
                        Else
                            sFolderTitle = sPath
                        End If
                    End If
                End If
            End If

            ' The heading links back to the same path through GoDirClose, so clicking it reloads
            ' the page. The title is decoded before encoding, so an already encoded "&amp;" does
            ' not become "&amp;amp;", while a raw "<" still turns into an entity.
            sAll.AppendLine("<H1><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoDirClose('" & JsArg(sPath) & "')" & Chr(34) & " title=" & Chr(34) & "Aktualisieren" & Chr(34) & ">" + System.Net.WebUtility.HtmlEncode(System.Net.WebUtility.HtmlDecode(sFolderTitle)) + "</a></H1>")

            ' The first matching Case applies. The start page and the root get no form here, and a
            ' drive root gets none either. Only a plain folder path gets the search form.
            Select Case sPath.ToLower
                Case "start"

                Case "start"

                    sAll.AppendLine("<form id=" & Chr(34) & "myForm" & Chr(34) & " name=" & Chr(34) & "myForm" & Chr(34) & " method=" & Chr(34) & "get" & Chr(34) & " action=" & Chr(34) & "" & Chr(34) & " onSubmit=" & Chr(34) & "DoThema(myForm.Eingabe.value)" & Chr(34) & ">")
                    sAll.AppendLine("Thema wählen <select style=" & Chr(34) & "font-size: 20px;" & Chr(34) & ">")
                    sAll.AppendLine("<option value=" & Chr(34) & "default" & Chr(34) & ">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</option>")
                    sAll.AppendLine("<option value=" & Chr(34) & "Sound" & Chr(34) & ">Sound</option>")
                    sAll.AppendLine("<option value=" & Chr(34) & "Bilder" & Chr(34) & ">Bilder</option>")
                    sAll.AppendLine("<option value=" & Chr(34) & "Dateien" & Chr(34) & ">Dateien</option>")
                    sAll.AppendLine("")
                    sAll.AppendLine("</select>")
                    sAll.AppendLine("</form>")
                Case ""

                Case Else
                    If Not sPath.EndsWith("\") Then
                        Dim sMySearch As String = sCurrentSearch
                        If (sCurrentSearch.Contains("?") = True) Then
                            ' sCurrentSearch may have the form "path?term". Only the text after
                            ' the first "?" is kept, so "C:\x?abc" gives "abc".
                            sMySearch = sCurrentSearch.Substring((sCurrentSearch.IndexOf("?") + 1), (sCurrentSearch.Length - sCurrentSearch.IndexOf("?") - 1))
                        End If

                        ' Submitting the form calls DoCmd with the path, a "?" and the typed term.
                        ' JsArg is applied to the path before it is placed inside the
                        ' single-quoted script argument.
                        sAll.AppendLine("<form id=" & Chr(34) & "myForm" & Chr(34) & " name=" & Chr(34) & "myForm" & Chr(34) & " action=" & Chr(34) & "" & Chr(34) & " method=" & Chr(34) & "get" & Chr(34) & " onSubmit=" & Chr(34) & "DoCmd('" & JsArg(sPath) & "?'+myForm.Eingabe.value)" & Chr(34) & ">")
                        sAll.AppendLine("Suche <input style=" & Chr(34) & "font-size: 20px;" & Chr(34) & " type=" & Chr(34) & "text" & Chr(34) & " name=" & Chr(34) & "Eingabe" & Chr(34) & " id=" & Chr(34) & "Eingabe" & Chr(34) & " value=" & Chr(34) & "" & Chr(34) & " onfocus=" & Chr(34) & "myForm.Eingabe.select()" & Chr(34) & " />")
                        sAll.AppendLine("&nbsp;&nbsp;&nbsp;<a href=" & Chr(34) & "#" & Chr(34) & " onClick=" & Chr(34) & "DoCmd('" & JsArg(sPath) & "?'+myForm.Eingabe.value)" & Chr(34) & ">" & sSearchIcon & "</a>")
                        sAll.AppendLine("</form>")

                    End If
            End Select


            ' The page body is chosen here. An existing directory gets the full listing and
            ' "start" gets the start page. Any other non-empty path gets a not-found message, and
            ' the empty path gets the root view.
            If sPath <> "" Then
                ''''''''''''''''''''''''''''''
                ' Verzeichnislisting
                ''''''''''''''''''''''''''''''
                If Directory.Exists(sPath) Then
                    ' CurrentPath is read and stored as OldPath before it is overwritten. In the
                    ' reverse order, OldPath would already hold the new path.
                    Dim sOldPath As String = GetValue("CurrentPath")
                    Dim di As New DirectoryInfo(sPath)
                    SetValue("OldPath", sOldPath)
                    SetValue("CurrentPath", sPath)
                    ' HTML
                    If Not sPath.EndsWith("\") Then
                        sAll.AppendLine("<table width=" & Chr(34) & "960" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "0" & Chr(34) & ">")
                        sAll.AppendLine("<tr>")

                        ' The A–Z bar appears only outside a search and only when file or folder
                        ' indexing is on. Chr(Asc("A") + i) for i from 0 to 25 gives the letters A
                        ' to Z, and each cell links to the anchor of its letter, for example i = 2
                        ' gives "#C".
                        If sCurrentSearch.Length = 0 Then
                            If bFolderIndexFile = True Or bFolderIndexDir = True Then
                                For i As Integer = 0 To 25
                                    sAll.AppendLine(" <td align=" & Chr(34) & "center" & Chr(34) & "><a href=" & Chr(34) & "#" & Chr(Asc("A") + i) & Chr(34) & ">" & "<strong>&nbsp;" + Chr(Asc("A") + i) + "&nbsp;" & "</strong>" & "</a></td>")
                                Next
                            End If
                        End If
                        sAll.AppendLine("</tr>")
                        sAll.AppendLine("</table>")
                    End If
                    sAll.AppendLine("<p>")

                    ' The Start link is always shown. A drive root always gets DoDriveOptions. A
                    ' folder gets DoFolderOptions when its ini was loaded, and DoNewFolderOptions
                    ' otherwise.
                    sAll.AppendLine("<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoDirClose('Start')" & Chr(34) & ">Start</a>")

                    If bOptionFile Then
                        If sPath.EndsWith("\") Then
                            sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoDriveOptions('" & JsArg(sPath) & "')" & Chr(34) & ">Optionen</a>")
                        Else
                            sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoFolderOptions('" & JsArg(sPath) & "')" & Chr(34) & ">Optionen</a>")
                        End If
                    Else
                        If sPath.EndsWith("\") Then
                            sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoDriveOptions('" & JsArg(sPath) & "')" & Chr(34) & ">Optionen</a>")
                        Else
                            sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoNewFolderOptions('" & JsArg(sPath) & "')" & Chr(34) & ">Optionen</a>")
                        End If
                    End If

                    ' During a search only "Neue Suche" is offered. Otherwise a folder without an
                    ' ini gets a back link. A folder with an ini gets a random-play link whose
                    ' label reflects bFolderPlayRandom; both labels call DoPlayRandom.
                    If sCurrentSearch <> "" Then
                        sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoSearch()" & Chr(34) & ">Neue Suche</a>")
                    Else
                        If bOptionFile = False Then
                            sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoLast()" & Chr(34) & ">Zurück</a>")
                        End If

                        If bOptionFile Then
                            If bFolderPlayRandom = True Then
                                sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoPlayRandom('" & JsArg(sPath) & "')" & Chr(34) & ">Zufällig ein</a>")
                            Else
                                sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoPlayRandom('" & JsArg(sPath) & "')" & Chr(34) & ">Zufällig aus</a>")
                            End If
                        End If
                    End If
                    If bOptionFile Then
                        sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoStop()" & Chr(34) & ">Stop</a>")
                    End If

                    sAll.AppendLine("</p>")
                    ' At a drive root, or a directory without a parent, the up icon returns to the
                    ' root view. Otherwise it goes to the parent directory, but only when no
                    ' search is active and bFolderHideDirUp is false. Both ini branches emit the
                    ' same link.
                    If sPath.EndsWith(":\") Or di.Parent Is Nothing Then
                        sAll.AppendLine("<p><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoDirClose('')" & Chr(34) & ">" & sIconUp + "</a></p>")
                    Else
                        If sCurrentSearch.Length = 0 Then
                            If bFolderHideDirUp = False Then
                                If bOptionFile Then
                                    sAll.AppendLine("<p><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoDirClose('" + JsArg(di.Parent.FullName) + "')" & Chr(34) & ">" + sIconUp + "</a></p>")
                                Else
                                    sAll.AppendLine("<p><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoDirClose('" + JsArg(di.Parent.FullName) + "')" & Chr(34) & ">" + sIconUp + "</a></p>")
                                End If
                            End If
                        End If
                    End If

                    ' The search term starts after a leading character, so "?abc" shows "abc" in
                    ' the heading. A one-character value is passed to WriteFolder rather than
                    ' WriteSuche. bFolderShowImages is forced on before the search so that
                    ' matching images and videos can be shown.
                    If sCurrentSearch.Length > 1 Then
                        ' Suchen
                        sAll.AppendLine("<h1>Suche " + sCurrentSearch.Substring(1, sCurrentSearch.Length - 1) + "</h1>")
                        ' Bilder und Videos können angezeigt werden
                        bFolderShowImages = True
                        WriteSuche(sAll, sListAll, sPath, di)
                    Else
                        ' Ordner auslesen!
                        WriteFolder(sAll, sListAll, sPath, di)
                    End If

                    ' The footer appears only when the listing writer did not set bFolderError.
                    ' The delete link also requires that the folder is not protected and that its
                    ' ini was loaded.
                    If Not bFolderError Then
                        sAll.AppendLine("<p>")
                        sAll.AppendLine("<hr>")
                        ' Optionen Anzeigen
                        sAll.AppendLine("<a href=" & Chr(34) & "#_top" & Chr(34) & " name=" & Chr(34) & "optionen" & Chr(34) & ">" + sTopIcon + "</a>")
                        sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoHelp()" & Chr(34) & ">Hilfe</a>")

                        If bFolderProtected = False Then
                            If bOptionFile = True Then
                                sAll.AppendLine("&nbsp;<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoDeleteFolder('" & JsArg(sPath) & "')" & Chr(34) & ">Ordner löschen</a>")
                            End If
                        End If
                    End If

                ElseIf (sPath.ToLower = "start") Then
                    ' The start page stores "start" as CurrentPath and leaves the content to
                    ' WriteStart.
                    SetValue("CurrentPath", sPath)
                    WriteStart(sAll, sPath)
                Else

                    ' Verzeichnis nicht gefunden!

                    sAll.AppendLine("<p><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoDir('Start')" & Chr(34) & ">Start</a></p>")
                    sAll.AppendLine("<p>Verzeichnis existiert nicht</p>")
                    sAll.AppendLine("<p>" & sPath & "</p>")
                    sAll.AppendLine("<p><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "GoBack()" & Chr(34) & ">Zur&uuml;ck</a></p>")

                End If

            Else
                ' Root
                WriteRoot(sAll)
            End If

            ' The key handler makes Enter in a text field run DoCmd with the search term. It
            ' returns false so the form does not submit a second time. Here the path is escaped by
            ' doubling backslashes and escaping single quotes, so C:\a'b becomes C:\\a\'b inside
            ' the script string.
            sAll.AppendLine("</p>")
            sAll.AppendLine("<script type=" & Chr(34) & "text/javascript" & Chr(34) & "> ")
            sAll.AppendLine("//<![CDATA[")
            sAll.AppendLine("function stopRKey(evt) { ")
            sAll.AppendLine("var evt = (evt) ? evt : ((event) ? event : null); ")
            sAll.AppendLine("var node = (evt.target) ? evt.target : ((evt.srcElement) ? evt.srcElement : null); ")
            sAll.AppendLine("if ((evt.keyCode == 13) && (node.type==" & Chr(34) & "text" & Chr(34) & "))  {")
            sAll.AppendLine("DoCmd('" & sPath.Replace("\", "\\").Replace("'", "\'") & "?'+myForm.Eingabe.value)")
            sAll.AppendLine("return false;")
            sAll.AppendLine("} ")
            sAll.AppendLine("}")
            sAll.AppendLine("document.onkeypress = stopRKey; ")
            sAll.AppendLine("//]]>")
            sAll.AppendLine("</script>")

            sAll.AppendLine("</BODY>")
            sAll.AppendLine("</HTML>")

            ''''''''''''''''''''''''''''''
            ' Listing in Datei
            ''''''''''''''''''''''''''''''
            Using MyStream As New FileStream(sFolderFileListFile, FileMode.Create, FileAccess.Write)
                Using MyWriter As New StreamWriter(MyStream)
                    ' FileMode.Create truncates the file, so seeking to the end leaves the
                    ' position at zero, and the new text replaces the old listing.
                    MyWriter.BaseStream.Seek(0, SeekOrigin.End)
                    MyWriter.Write(sListAll.ToString)
                End Using
            End Using

            ''''''''''''''''''''''''''''''
            ' HTML in Datei
            ''''''''''''''''''''''''''''''
            Using MyStream As New FileStream(sOutputPath, FileMode.Create, FileAccess.Write)
                Using MyWriter As New StreamWriter(MyStream)
                    MyWriter.BaseStream.Seek(0, SeekOrigin.End)
                    ' The page is written only after the listing file, so both files are on disk
                    ' before mshta starts.
                    MyWriter.Write(sAll.ToString)
                End Using
            End Using

            ' mshta is taken from the system folder, and the page path is quoted so that spaces
            ' survive. Dispose only releases this Process object; the started mshta keeps running.
            If File.Exists(sOutputPath) Then
                Dim myProcess As New Process()
                myProcess.StartInfo.UseShellExecute = True
                myProcess.StartInfo.RedirectStandardOutput = False
                myProcess.StartInfo.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mshta.exe"
                myProcess.StartInfo.Arguments = Chr(34) + sOutputPath + Chr(34)
                myProcess.Start()
                myProcess.Dispose()
            End If
        Catch ex As Exception
            ' Any exception shows a message box titled with the routine name and ends the call. If
            ' the failure happens before the writes, no new page is opened.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Sub GoDir")
        End Try
    End Sub

End Module
