' Builds the HTML application (HTA) pages the viewer shows: the search result list, the shared
' page head with HTA attributes, script and styles, and a help page that is written to the temp
' folder and opened with mshta.exe. It also finds per-folder display options by walking up from a
' folder to the nearest options.ini, opens files through the shell, and moves a folder's files to
' another folder. The methods share module-level state: the icon markup strings, the folder option
' values, sCurrentSearch, sTempPath and g, which is inserted around every HTML attribute value.
' WriteHeader also writes a marker file in sTempPath and passes its path to WriteScript.
Imports System.IO
Imports System.Text


Partial Module main

#Region "Globale Variable"

#End Region

    ''' <summary>
    ''' Appends the search result section to sb. It picks the icon markup by the folder background
    ''' colour, splits sCurrentSearch into a path and a file pattern, lists matching files in di and
    ''' all its subfolders, and passes them to writeFileList.
    ''' </summary>
    Private Sub WriteSuche(ByRef sb As StringBuilder, _
                       ByVal sbFileList As StringBuilder, _
                       ByVal sPath As String, _
                       ByRef di As DirectoryInfo)

        ' Only the colour name "white", in any case, selects the icon files ending in "b.png".
        ' Every other value, including hex codes such as "#333333", selects the "w.png" set.
        If sFolderBackGroundColor.ToLower = "white" Then
            '----------------------------------------------------------------------
            ' Icon Blue
            sImageStar = "&nbsp;"
            sIconTop = "<img src=" & g & "tb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
              " " & " border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
            sIconExplore = "<img src=" & g & "eb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
            sIconPlay = "<img src=" & g & "pb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
            sIconLink = "<img src=" & g & "lb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
            sIconShow = "<img src=" & g & "vb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
            ' The music icon is 32 pixels, larger than the 25-pixel action icons.
            sIconNote = "<img src=" & g & "nb.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"
            '------------------------------------------------------------------------
        Else
            '----------------------------------------------------------------------
            ' Icon White
            sImageStar = "&nbsp;"
            sIconTop = "<img src=" & g & "tw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
             " " & " border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
            sIconExplore = "<img src=" & g & "ew.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
            sIconPlay = "<img src=" & g & "pw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
            sIconLink = "<img src=" & g & "lw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
            sIconShow = "<img src=" & g & "vw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
            sIconNote = "<img src=" & g & "nw.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & _
                       " " & " border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"
            '------------------------------------------------------------------------
        End If

        ' die einzelnen Dateien und Ordner holen
        Dim directories As DirectoryInfo() = Nothing
        ' Defaults: with no search string, every file under di at every depth is listed.
        Dim fis As FileInfo() = Nothing
        Dim sMessage As String = ""
        Dim searchDepth As System.IO.SearchOption = System.IO.SearchOption.AllDirectories
        Dim sPattern As String = "*"

        ' sCurrentSearch has the form "path?pattern". A string without "?" keeps the pattern "*".
        If sCurrentSearch <> "" Then
            '-------------------------------------------------------------------------
            ' Switch  "*" auf alte sPath einstellen
            searchDepth = System.IO.SearchOption.AllDirectories
            '  hier wird gesucht
            If sCurrentSearch.Contains("?") Then
                ' Example: "C:\Musik?*.mp3" gives sPath "C:\Musik" and sPattern "*.mp3".
                ' "C:\Musik?" gives an empty pattern, which is reset to "*" below.
                sPath = sCurrentSearch.Substring(0, sCurrentSearch.IndexOf("?"))
                sPattern = sCurrentSearch.Substring(sCurrentSearch.IndexOf("?") + 1, sCurrentSearch.Length - sCurrentSearch.IndexOf("?") - 1)
            End If
            If sPattern.Length = 0 Then
                sPattern = "*"
            End If
            ' The whole search string, path included, is stored under "LastSearch". When there is
            ' no search, the stored value is cleared.
            SetValue("LastSearch", sCurrentSearch)
            '-------------------------------------------------------------------------
        Else
            SetValue("LastSearch", "") 'Keine Suchstring gewesen
        End If

        ' Both enumerations walk the whole tree. If either throws, for example on an unreadable
        ' subfolder, control jumps to the catch block, so no partial list is written.
        Try

            ' die einzelnen Dateien und Ordner holen
            directories = di.GetDirectories(sPattern, searchDepth)
            fis = di.GetFiles(sPattern, searchDepth)
            ' The heading counts files only; folders are not included.
            sb.AppendLine("<h1>" & fis.Length & " Dateien</h1><hr />")
            '---------------------------------------------------------------------
            ' Suche der  Dateien
            writeFileList(sb, sbFileList, fis)
            '---------------------------------------------------------------------

        Catch ex As Exception
            ' Messages are HTML-encoded so that text with "<" or "&" cannot break the page markup.
            sb.AppendLine("<p>" & "Error: " & System.Net.WebUtility.HtmlEncode(sMessage) & "</p><p>" & System.Net.WebUtility.HtmlEncode(ex.Message) & "</p>")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the module-level folder display options for sPath: the index, play and hide-up flags,
    ''' title, background image, background colour and text colour. Drive roots get fixed defaults.
    ''' Any other folder walks upward to the first folder that holds options.ini and loads it with
    ''' GetFolderInfo. If none is found up to the top, it uses a per-drive ini in sMyPath or the
    ''' defaults.
    ''' </summary>
    Private Sub SearchFolderOptions(ByVal sPath As String)
        ' options.ini suchen.
        ' zuerst im aktueller Pfad, dann werden nach oben die ÄHnlichkeit ermittelt 
        If sPath.EndsWith(":\") Then
            ' A drive root such as "D:\" gets a dark page with white text, no background image,
            ' and the path as its title.
            bFolderIndexDir = False
            bFolderPlay = False
            bFolderHideDirUp = False
            sFolderTitle = sPath
            sFolderBackgroundImage = "no"
            sFolderBackGroundColor = "#333333"
            sFolderTextColor = "white"
            Return
        End If


        Dim bOption As Boolean = False

        ' For a path that does not exist, the method returns and the option values from the
        ' previous call stay in place.
        If Directory.Exists(sPath) = False Then
            Return 'Es Exitiert nicht 
        End If

        Dim dirInfo As New DirectoryInfo(sPath)
        While File.Exists(dirInfo.FullName & "\options.ini") = False
            ' The top has been reached: either a drive root or a folder with no parent.
            If dirInfo.FullName.EndsWith(":\") Or dirInfo.Parent Is Nothing Then
                'eben kein options File gefunden
                If File.Exists(sMyPath & dirInfo.FullName.ToLower.Replace(":\", "") & ".ini") Then
                    GetFolderInfo(sMyPath & dirInfo.FullName.ToLower.Replace(":\", "") & ".ini")
                Else
                    bFolderIndexDir = False
                    bFolderPlay = False
                    bFolderHideDirUp = False
                    ' A network share has no drive and no label. With an empty label, the title
                    ' falls back to the full path.
                    sFolderTitle = If(dirInfo.FullName.StartsWith("\\"), "", New DriveInfo(dirInfo.FullName).VolumeLabel)
                    ' Example: volume label "Daten" on "D:\" gives the title "Daten (D)". An empty
                    ' label gives the requested path instead.
                    If sFolderTitle.Length = 0 Then
                        sFolderTitle = sPath
                    Else
                        sFolderTitle = sFolderTitle & " (" & dirInfo.FullName.Replace(":\", "") & ")"
                    End If

                    sFolderBackgroundImage = "no"
                    sFolderBackGroundColor = "#333333"
                    sFolderTextColor = "white"
                End If
                ' bOption records that the options are already set, so the options.ini read after
                ' the loop is skipped.
                bOption = True
                Exit While
            Else
                ' ein Verzeichnis aufstellen
                dirInfo = New DirectoryInfo(dirInfo.Parent.FullName)
            End If
        End While

        If bOption = False Then
            ' Reached only when the loop stopped because dirInfo contains options.ini.
            GetFolderInfo(dirInfo.FullName & "\options.ini")
        End If
    End Sub


    '-----------------------------------------------------------------------
    Private Sub WriteHeader(ByRef sb As StringBuilder, ByVal sPath As String, ByVal hinfo As headerInfo, ByVal bFullScript As Boolean)

        ' The file name of the running executable. It goes into the window caption below.
        Dim sNameHTA As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim sAppName As String = AppDomain.CurrentDomain.BaseDirectory & sNameHTA.Substring(0, sNameHTA.LastIndexOf(".")) & ".txt"
        Dim sHeaderText As String
        Dim sTemp As String
        ' Only the part from "?" onward is kept, and it is appended to sPath. Example: sPath
        ' "C:\Musik" with search "C:\Musik?*.mp3" becomes "C:\Musik?*.mp3". The shared
        ' sCurrentSearch is overwritten in place, so later readers see only "?*.mp3". Without "?",
        ' the whole search string is appended.
        If sCurrentSearch.Length > 0 Then
            If sCurrentSearch.Contains("?") Then
                ' die search String isolieren.
                sCurrentSearch = sCurrentSearch.Substring(sCurrentSearch.IndexOf("?"), sCurrentSearch.Length - sCurrentSearch.IndexOf("?"))
            End If
            sPath = sPath & sCurrentSearch
        End If

        ' The file list name comes from the combined path through getTempName, so each folder and
        ' search gets its own file.
        sFolderFileListFile = sTempPath & getTempName(sPath) & ".txt"
        sb.AppendLine("<!-- ")
        sb.AppendLine("")
        sb.AppendLine("Interaktive Hypertext Applikation")
        sb.AppendLine("")
        sb.AppendLine("@ autor:" & vbTab & "Max Muster ©")
        sb.AppendLine("@ email:" & vbTab & "max@autor.example")
        sb.AppendLine("@ website:" & vbTab & "http://www.autor.example")
        sb.AppendLine("-->")
        sb.AppendLine("<HTML>")
        sb.AppendLine("<HEAD>")

        sHeaderText = AppDomain.CurrentDomain.BaseDirectory & sNameHTA & " - "

        ' The caption is encoded because it is placed inside attribute values.
        Dim sAppTitle As String = System.Net.WebUtility.HtmlEncode(sHeaderText & sPath)
        sb.AppendLine("<hta:application id=" & g & sAppTitle & g & " applicationname=" & g & sAppTitle & g & ")")
        sb.AppendLine("border=" & g & "thin" & g)
        sb.AppendLine("borderstyle=" & g & "static" & g)
        sb.Append("caption=" & g & "yes" & g & " contextmenu=" & g & "yes" & g)
        sb.AppendLine("")
        ' Icon, maximize button, selection, single instance and window state come from hinfo. The
        ' other HTA attributes are fixed.
        sb.Append("icon=" & g & hinfo.Favicon & g & " innerborder=" & g & "no" & g)
        sb.AppendLine("")
        sb.Append("maximizebutton=" & g & hinfo.Maximize & g & " minimizebutton=" & g & "yes" & g)
        sb.AppendLine("")
        sb.Append("navigable=" & g & "yes" & g & " scroll=" & g & "auto" & g)
        sb.AppendLine("")
        sb.Append("scrollflat=" & g & "yes" & g & " selection=" & g & hinfo.Selection & g)
        sb.AppendLine("")
        sb.Append("showintaskbar=" & g & "yes" & g & " singleinstance=" & g & hinfo.SingleInstance & g)
        sb.AppendLine("")
        sb.Append("sysmenu=" & g & "yes" & g & " version=" & g & "1.0" & g)
        sb.AppendLine("")
        sb.Append("windowState=" & g & hinfo.State & g & " >")
        sb.AppendLine("")
        sb.AppendLine("")
        ' 'ein Title für die Schaltleiste
        If sPath.Length = 0 Then
            '---------------------------------------------------------------------------------------
            sb.AppendLine("<TITLE>" & System.Net.WebUtility.HtmlEncode(sMyName & " - Root" & sPath) & "</TITLE>")
            '-----------------------------------------------------------------------------------------
        Else
            ' The title shows the program name followed by the path, including any search suffix.
            sb.AppendLine("<TITLE>" & System.Net.WebUtility.HtmlEncode(sMyName & " - " & sPath) & "</TITLE>")
        End If
        sb.AppendLine("")

        ' 'z.Z für aufruf für refresh Variable
        ' temporär Name für javaScript 
        sTemp = getTempName(sPath) & ".tmp"
        ' WriteAllText does not create folders, so the temp folder must exist first.
        If Directory.Exists(sTempPath) = False Then
            Directory.CreateDirectory(sTempPath)
        End If
        ' The marker file is created or reset to "start" on each header write. Its full path is
        ' passed to WriteScript.
        File.WriteAllText(sTempPath & sTemp, "start")

        ' -----------------------------------------------------------
        ' Script schreiben
        WriteScript(sb, sPath, hinfo.Size, sTempPath & sTemp, bFullScript)
        ' -----------------------------------------------------------
        '  Style einschreiben.
        sb.AppendLine("<style type=" & g & "text/css" & g & ">")
        sb.AppendLine("<!--")

        ' The text colour for body and table cells comes from hinfo.Text.
        sb.AppendLine("body,td,th {color: " & hinfo.Text & ";" & vbTab & "font-family: Arial, Helvetica, sans-serif;font-size: large;}")
        ' body Stil
        sb.AppendLine("body {background-color: " & hinfo.Color & ";")
        ' The image value "no", in any case, or an empty value turns the background image off.
        ' Otherwise the image is fixed, centred and not repeated.
        If hinfo.Image.ToLower <> "no" Then
            If hinfo.Image.Length > 0 Then
                sb.AppendLine("background-image: url(" & g & hinfo.Image & g & ");")
                sb.AppendLine("background-repeat: no-repeat;")
                sb.AppendLine("background-attachment: fixed;")
                sb.AppendLine("background-position: center;")
            End If
        End If
        sb.AppendLine("}")
        'both
        sb.AppendLine("a {color: " & hinfo.Text & ";text-decoration: none;}")
        ' The "mark" link highlight is inverted by background: a white page gets white text on
        ' blue, and any other colour gets blue text on white.
        If hinfo.Color.ToLower = "white" Then
            sb.AppendLine("a.mark {color: #fff;")
            sb.AppendLine("background-color: #5371FF;")
            sb.AppendLine("text-decoration: none;")
            sb.AppendLine("}")
           
        Else
            sb.AppendLine("a.mark {color: #7E89ED;")
            sb.AppendLine("background-color: #fff;")
            sb.AppendLine("text-decoration: none;")
            sb.AppendLine("}")
        End If
        ' 'steuert die Zeichen in der Fußzeile
        sb.AppendLine(".small {")
        sb.AppendLine("font-size: 15px;")
        sb.AppendLine("}")
        sb.AppendLine("-->")
        sb.AppendLine("</style>")

        sb.AppendLine("<meta http-equiv=" & g & "Content-Type" & g & " content=" & g & "text/html; charset=utf-8" & g & " />")
        sb.AppendLine("</HEAD>")

    End Sub

    ''' <summary>
    ''' Opens the file with the program the shell associates with it. A path that does not exist is
    ''' ignored without a message.
    ''' </summary>
    Private Sub GoFile(ByVal sFileName As String)
        Dim path As String = sFileName

        If File.Exists(path) = True Then
            Dim p As New Process()
            p.StartInfo.UseShellExecute = True ' uses the operating system shell
            p.StartInfo.RedirectStandardOutput = False
            p.StartInfo.FileName = path
            p.Start()
        End If


    End Sub

    ''' <summary>
    ''' Builds the help page with WriteHeader, without the full script, and adds an icon legend
    ''' table. It saves the page as an .hta file in sTempPath, named after the executable, and
    ''' starts it with mshta.exe from the system folder.
    ''' </summary>
    Private Sub GoHelp()
        Dim sb As New StringBuilder
        Dim sInfo As New headerInfo("Hilfe", "680,680", "normal", "no", "#FBFFA6", "black", "help.ico", "yes", "yes", "yes")
        WriteHeader(sb, "Help", sInfo, False)
        sb.AppendLine("<BODY " & "ONLOAD=" & g & "AppStart()" & g & ">")
        sb.AppendLine("<a name=" & g & "#_top" & g & "></a>")


        sb.AppendLine("<H1>Datei Browser</H1>")

        Dim sTopIcon As String = ""

        sTopIcon = "<img src=" & g & "tb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & _
     " " & " border=" & g & "0" & g & ">"

        ' This overwrites the shared icon strings with 48-pixel versions. WriteSuche assigns them
        ' again on each call, so result pages get their own sizes back.
        sIconExplore = "<img src=" & g & "eb.png" & g & " width=" & g & "48" & g & " height=" & g & "48" & g & _
           " " & " border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"

        sIconPlay = "<img src=" & g & "pb.png" & g & " width=" & g & "48" & g & " height=" & g & "48" & g & _
         " " & " border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
        sIconLink = "<img src=" & g & "lb.png" & g & " width=" & g & "48" & g & " height=" & g & "48" & g & _
         " " & " border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
        sIconShow = "<img src=" & g & "vb.png" & g & " width=" & g & "48" & g & " height=" & g & "48" & g & _
         " " & " border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"

        sb.AppendLine("</p>")
        sb.AppendLine("<h3>Anleitung zur Bedienung</h3>")
        sb.AppendLine("<hr />")

        ' die Symbole erläutern

        sb.AppendLine("<h2>Symbole</h2>")
        sb.AppendLine("<table border=" & g & "0" & g & ">")
        sb.AppendLine("<tr>")
        sb.AppendLine("<td>")
        sb.AppendLine(sIconPlay)
        sb.AppendLine("</td>")
        sb.AppendLine("<td>")
        sb.AppendLine("Dateien werden in die Playlist von VLC media player eingereiht")
        sb.AppendLine("</td>")
        sb.AppendLine("</tr>")
        sb.AppendLine("<tr>")
        sb.AppendLine("<td>")
        sb.AppendLine(sIconLink)
        sb.AppendLine("</td>")
        sb.AppendLine("<td>")
        sb.AppendLine("Verlinkung zu einer Datei oder einen Ordner erstellen")
        sb.AppendLine("</td>")
        sb.AppendLine("</tr>")
        sb.AppendLine("<tr>")
        sb.AppendLine("<td>")
        sb.AppendLine(sIconShow)
        sb.AppendLine("</td>")
        sb.AppendLine("<td>")
        sb.AppendLine("Datei oder Verlinkung zu Ordner Anzeigen")
        sb.AppendLine("</td>")
        sb.AppendLine("</tr>")
        sb.AppendLine("<tr>")
        sb.AppendLine("<td>")
        sb.AppendLine(sIconExplore)
        sb.AppendLine("</td>")
        sb.AppendLine("<td>")
        sb.AppendLine("Datei oder Ordner im Explorer zeigen")
        sb.AppendLine("</td>")
        sb.AppendLine("</tr>")
        sb.AppendLine("</table>")

        ' The loop runs from 0 to 10 inclusive, so it adds 11 line breaks.
        For i As Integer = 0 To 10
            sb.AppendLine("<br />")
        Next
        sb.AppendLine("<hr />")

        sb.AppendLine("<p class=" & g & "small" & g & ">")
        sb.AppendLine("<a href=" & g & "#_top" & g & " name=" & g & "optionen" & g & ">" & sTopIcon & "</a>")
        sb.AppendLine("&nbsp;&nbsp;Icons made by Roundicons from www.flaticon.com</a> is licensed by <a href=" & g & "#" & g & " title=" & g & "Creative Commons BY 3.0" & g & ">CC 3.0 BY</a>")
        sb.AppendLine("</p>")

        sb.AppendLine("</BODY>")
        sb.AppendLine("</HTML>")

        Dim sName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The executable name loses its extension and gets ".hta", so each help call replaces the
        ' same file.
        Dim sFilename As String = sTempPath & sName.Substring(0, sName.LastIndexOf(".")) & ".hta"
        ' FileMode.Create truncates any existing file, so the seek to the end lands at position 0
        ' and the page replaces the old content.
        Using stream As New StreamWriter(New FileStream(sFilename, FileMode.Create, FileAccess.Write))
            stream.BaseStream.Seek(0, SeekOrigin.End)
            stream.Write(sb.ToString())
            stream.Close()
        End Using
        ' Hilfedatei starten
        If File.Exists(sFilename) = True Then
            Dim p As New Process()
            p.StartInfo.UseShellExecute = True ' uses the operating system shell
            p.StartInfo.RedirectStandardOutput = False
            p.StartInfo.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\mshta.exe"
            ' The path is quoted so that a temp path with spaces stays one argument.
            p.StartInfo.Arguments = Chr(34) & sFilename & Chr(34)
            p.Start()
        End If
    End Sub

    ''' <summary>
    ''' Asks for a target folder, then moves each file directly in sPath, except options.ini, into
    ''' that folder. Subfolders are not moved. The folder view is refreshed afterwards.
    ''' </summary>
    Private Sub MultiMove(ByVal sPath As String)
        Using FBD As New FolderBrowserDialog
            If FBD.ShowDialog = DialogResult.OK Then
              
                Dim d As New DirectoryInfo(sPath)
                Dim sNewPath As String = FBD.SelectedPath
                ' A trailing backslash is added so that the name can be appended directly. A drive
                ' root such as "E:\" already ends with one.
                If sNewPath.EndsWith("\") = False Then
                    sNewPath = sNewPath & "\"
                End If
                Dim Files As FileInfo() = d.GetFiles()
                For Each fi As FileInfo In Files
                    ' The name check is an exact, case-sensitive string comparison.
                    If fi.Name <> "options.ini" Then
                        Try
                            File.Move(fi.FullName, sNewPath & fi.Name)
                        Catch ex As Exception
                            ' A failed move, for example when the target name already exists,
                            ' shows the error and the file path, and the loop goes on with the
                            ' next file.
                            MsgBox(ex.Message & vbNewLine & vbNewLine & fi.FullName, MsgBoxStyle.Exclamation)
                        End Try

                    End If


                Next fi
            End If
        End Using
        ' The refresh also runs when the dialog is cancelled.
        RefreshFolder(sPath)
    End Sub

End Module
