Imports System.IO
Imports System.IO.Path
Imports System.Text


Partial Module main

    ''' <summary>
    ''' Renders one folder as HTML into sb. It picks icon markup for the colour theme and reads
    ''' options.ini if present. It lists the subfolders, plus .txt files that point at a folder, as
    ''' table rows with action links. It then counts the remaining files, offers to rename
    ''' problematic names, and hands the file list to writeFileList. Any exception replaces
    ''' everything in sb with an error page.
    ''' </summary>
    Private Sub WriteFolder(ByRef sb As StringBuilder, ByRef sbFileList As StringBuilder, ByVal sPath As String, ByRef di As DirectoryInfo)
        Dim sExtension As String = ""
        ' Becomes True only when options.ini exists in the folder; subfolder rows later use it to
        ' choose between GoDir and GoDirClose.
        Dim bIsOption As Boolean = False

        ' A white background or black text gets the image set whose names end in "b" (tb.png,
        ' eb.png, …); any other theme gets the set ending in "w". The module-level icon strings
        ' are rebuilt on every call, so the last theme rendered wins for later users of these
        ' fields.
        If sFolderBackGroundColor.ToLower = "white" Then
            sImageStar = "&nbsp;"
            sIconTop = "<img src=" & g & "tb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
            sIconExplore = "<img src=" & g & "eb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
            sIconPlay = "<img src=" & g & "pb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
            sIconLink = "<img src=" & g & "lb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
            sIconShow = "<img src=" & g & "vb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
            sIconNote = "<img src=" & g & "nb.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"
        ElseIf sFolderTextColor.ToLower = "black" Then
            sImageStar = "&nbsp;"
            sIconTop = "<img src=" & g & "tb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
            sIconExplore = "<img src=" & g & "eb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
            sIconPlay = "<img src=" & g & "pb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
            sIconLink = "<img src=" & g & "lb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
            sIconShow = "<img src=" & g & "vb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
            sIconNote = "<img src=" & g & "nb.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"
        Else
            ' Same markup as the branches above with the alternate image files; the note icon
            ' stays 32 pixels while the others are 25.
            sImageStar = "&nbsp;"
            sIconTop = "<img src=" & g & "tw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
            sIconExplore = "<img src=" & g & "ew.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
            sIconPlay = "<img src=" & g & "pw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
            sIconLink = "<img src=" & g & "lw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
            sIconShow = "<img src=" & g & "vw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
            sIconNote = "<img src=" & g & "nw.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"
        End If
        ' GetFolderInfo runs only when options.ini exists, so the folder settings it loads (for
        ' example the sFolder* values read later) stay at their previous values otherwise.
        If File.Exists(sPath & "\options.ini") Then
            GetFolderInfo(sPath)
            bIsOption = True
        End If
        ' Without an active search only the folder's own entries are listed; a search switches to
        ' a recursive listing below.
        Dim searchDirOption As SearchOption = SearchOption.TopDirectoryOnly
        Dim searchString As String = "*"
        If sCurrentSearch <> "" Then
            searchDirOption = SearchOption.AllDirectories
            ' A search of the form "path?term" splits at the first "?": "C:\Music?live" gives
            ' sPath "C:\Music" and searchString "live". di is not reassigned, so enumeration still
            ' starts at the directory passed in, and the new sPath only affects the existence
            ' checks and action links below.
            If sCurrentSearch.Contains("?") Then
                sPath = sCurrentSearch.Substring(0, sCurrentSearch.IndexOf("?"))
                searchString = sCurrentSearch.Substring(sCurrentSearch.IndexOf("?") + 1, sCurrentSearch.Length - sCurrentSearch.IndexOf("?") - 1)
            End If
            ' Wraps the term for a substring match: "live" becomes "*live*". Without a "?" the
            ' pattern becomes "***", which matches every name in the recursive listing.
            searchString = "*" & searchString & "*"
            ' Stores the current search, or clears it when there is none, so the value reflects
            ' the page last rendered.
            SetValue("LastSearch", sCurrentSearch)
        Else
            SetValue("LastSearch", "")
        End If
        Try
            ' Both arrays come from the same pattern and option, so a search filters folders and
            ' files alike; an access error here jumps straight to the error page in the Catch
            ' block.
            Dim directories As DirectoryInfo() = di.GetDirectories(searchString, searchDirOption)
            Dim files As FileInfo() = di.GetFiles(searchString, searchDirOption)
            ' The file count excludes the three system files only when they sit directly in sPath.
            ' With 10 files including Thumbs.db and desktop.ini, the heading shows 8.
            Dim nAnzahlFiles As Integer = files.Length
            If File.Exists(sPath & "/options.ini") Then
                nAnzahlFiles = nAnzahlFiles - 1
            End If
            If File.Exists(sPath & "/Thumbs.db") Then
                nAnzahlFiles = nAnzahlFiles - 1
            End If
            If File.Exists(sPath & "/desktop.ini") Then
                nAnzahlFiles = nAnzahlFiles - 1
            End If
            ' The folder count starts with the real subfolders and grows by one for each link file
            ' found below. For example, 3 folders plus 2 link files give "5 Ordner".
            Dim nAnzahlLinks As Integer = directories.Length
            For Each File As FileInfo In files
                ' A .txt file counts as a folder link only if it has exactly one line and that
                ' line names an existing directory. Files with more lines, or naming a missing
                ' path, stay ordinary files.
                If File.Extension.ToLower = ".txt" Then
                    Dim sTitle As String = File.Name.Replace("_", " ")
                    If sTitle.EndsWith(".txt") = True Then
                        sTitle = sTitle.Substring(0, sTitle.Length - 4)
                    End If
                    ' The file is read completely before the count is checked; a read failure here
                    ' also ends in the error page.
                    Dim sr As StreamReader = New StreamReader(File.FullName)
                    Dim sLine As String = ""
                    Dim alLines As New ArrayList
                    Do
                        sLine = sr.ReadLine()
                        If Not sLine Is Nothing Then
                            alLines.Add(sLine)
                        End If
                    Loop While Not sLine Is Nothing
                    sr.Close()
                    If alLines.Count = 1 Then
                        For Each line In alLines
                            If Directory.Exists(line.ToString) = True Then
                                nAnzahlLinks = nAnzahlLinks + 1
                            End If
                        Next

                    End If
                End If
            Next
            Dim sOrdner As String
            ' With at least one folder a heading with the count precedes the action links;
            ' otherwise only the links are written.
            If nAnzahlLinks > 0 Then
                sb.AppendLine("")
                sb.AppendLine("<h1>" & nAnzahlLinks & " Ordner</h1>")
                sb.AppendLine("<p>")
                ' A path ending in a backslash, such as a drive root "D:\", offers only the
                ' new-folder action. Any other path also offers "Ordner anhängen".
                If sPath.EndsWith("\") Then
                    sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "DoNewFolder('" & JsArg(sPath) & "')" & g & ">Neuen Ordner erstellen</a>")
                Else
                    sb.AppendLine("<a href=" & g & "#" & g & " onClick=" & g & "DoAddFolder('" & JsArg(sPath) & "')" & g & ">Ordner anhängen</a>")
                    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoNewFolder('" & JsArg(sPath) & "')" & g & ">Neuen Ordner erstellen</a>")
                End If
                sb.AppendLine("</p>")
                sb.AppendLine("<hr />")
                sb.AppendLine("")
                sb.AppendLine("")
            Else
                ' With no folders both actions appear regardless of the trailing backslash, and no
                ' heading is written.
                sb.AppendLine("<p>")
                sb.AppendLine("<a href=" & g & "#" & g & " onClick=" & g & "DoAddFolder('" & JsArg(sPath) & "')" & g & ">Ordner anhängen</a>")
                sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoNewFolder('" & JsArg(sPath) & "')" & g & ">Neuen Ordner erstellen</a>")

                sb.AppendLine("</p>")
                sb.AppendLine("<hr />")
                sb.AppendLine("")
                sb.AppendLine("")
            End If
            ' nZeileTop is a module-wide running offset. This block adds 300 for the header area,
            ' each table row adds 32, and the file heading adds 50.
            nZeileTop = nZeileTop + 300
            sb.AppendLine("<table width=" & g & "100%" & g & " border=" & g & "0" & g & ">")
            ' Second pass over the same files, this time emitting a row for each link file using
            ' the same one-line rule as the count above. Link rows therefore appear before the
            ' real subfolders in the table.
            For Each File As FileInfo In files
                If File.Extension.ToLower = ".txt" Then
                    Dim sTitle As String = File.Name.Replace("_", " ")
                    If sTitle.EndsWith(".txt") = True Then
                        sTitle = sTitle.Substring(0, sTitle.Length - 4)
                    End If
                    Dim sr As StreamReader = New StreamReader(File.FullName)
                    Dim sLine As String = ""
                    Dim alLines As New ArrayList
                    Do
                        sLine = sr.ReadLine()
                        If Not sLine Is Nothing Then
                            alLines.Add(sLine)
                        End If
                    Loop While Not sLine Is Nothing
                    sr.Close()
                    If alLines.Count = 1 Then
                        For Each line In alLines
                            If Directory.Exists(line.ToString) = True Then
                                ' bCloseWindow selects GoDirClose instead of GoDir for the title
                                ' link; the rest of the row is identical in both branches.
                                If bCloseWindow = True Then
                                    sb.AppendLine("<tr>")
                                    nZeileTop = nZeileTop + 32
                                    sb.AppendLine("<td>")
                                    sb.AppendLine("&nbsp;")
                                    sb.AppendLine("</td>")
                                    sb.AppendLine("<td>")
                                    ' The title is the file name with underscores turned into
                                    ' spaces and ".txt" removed, so "Live_Sets.txt" shows as "Live
                                    ' Sets". It is HTML-encoded, while the target path goes
                                    ' through JsArg.
                                    sb.AppendLine("<h2><a style=" & g & "clear:both;float:left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(line.ToString) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(sTitle) & "</a></h2>")
                                    sb.AppendLine("</td>")
                                    sb.AppendLine("<td>")
                                    sb.AppendLine("<p>&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "RunDir('" & JsArg(line.ToString) & "')" & g & ">" & sIconPlay & "</a>")
                                    ' The view action opens the .txt link file itself, whereas
                                    ' play and explore act on the folder named inside it.
                                    sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoShowFile('" & JsArg(File.FullName) & "')" & g & ">" & sIconShow & "</a>")
                                    sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(line.ToString) & "')" & g & ">" & sIconExplore & "</a>")
                                    sb.AppendLine("</p>")
                                    sb.AppendLine("</tr>")

                                    sb.AppendLine("</td>")

                                Else
                                    sb.AppendLine("<tr>")
                                    nZeileTop = nZeileTop + 32
                                    sb.AppendLine("<td>")
                                    sb.AppendLine("&nbsp;")
                                    sb.AppendLine("</td>")
                                    sb.AppendLine("<td>")
                                    sb.AppendLine("<h2><a style=" & g & "clear:both;float:left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDir('" & JsArg(line.ToString) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(sTitle) & "</a></h2>")
                                    sb.AppendLine("</td>")
                                    sb.AppendLine("<td>")
                                    sb.AppendLine("<p>&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "RunDir('" & JsArg(line.ToString) & "')" & g & ">" & sIconPlay & "</a>")
                                    sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoShowFile('" & JsArg(File.FullName) & "')" & g & ">" & sIconShow & "</a>")
                                    sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(line.ToString) & "')" & g & ">" & sIconExplore & "</a>")
                                    sb.AppendLine("</p>")
                                    sb.AppendLine("</tr>")
                                    sb.AppendLine("</td>")
                                End If

                            End If
                        Next

                    End If
                End If
            Next
            ' Resets the last-seen first letter so the first folder always starts a new letter
            ' heading when indexing is on.
            sOrdner = ""
            For Each directoryP As DirectoryInfo In directories
                If bFolderIndexDir = True Then
                    ' A heading row is inserted whenever a folder's upper-cased first letter
                    ' differs from the previous folder's. "abc", "Alpha", "beta" give headings A
                    ' and B; if names arrive unsorted, a letter can repeat.
                    If sOrdner <> directoryP.Name.Substring(0, 1).ToUpper Then
                        sb.AppendLine("<tr>")
                        nZeileTop = nZeileTop + 32
                        sb.AppendLine("<td>")
                        sOrdner = directoryP.Name.Substring(0, 1).ToUpper
                        ' "@" gets a plain heading. Every other letter becomes an anchor named
                        ' after the letter, linking back to "#_top".
                        If sOrdner = "@" Then
                            sb.AppendLine("<h1>" & sOrdner & "</h1>")
                        Else
                            sb.AppendLine("<h1><a name=" & g & sOrdner & g & " href=" & g & "#_top" & g & ">" & sOrdner & "</a></h1>")
                        End If
                        sb.AppendLine("</td>")
                        sb.AppendLine("<td>")
                        sb.AppendLine("&nbsp;")
                        sb.AppendLine("</td>")
                        sb.AppendLine("<td width=" & g & "30%" & g & ">")
                        sb.AppendLine("&nbsp;")
                        sb.AppendLine("</td>")
                        sb.AppendLine("</tr>")
                    End If
                End If
                ' When bFolderPlay is set, bCloseWindow alone decides GoDir versus GoDirClose.
                ' Every folder row carries play, link and explore actions.
                If bFolderPlay = True Then
                    sb.AppendLine("<tr>")
                    nZeileTop = nZeileTop + 32
                    sb.AppendLine("<td>")
                    sb.AppendLine("&nbsp;")
                    sb.AppendLine("</td>")
                    sb.AppendLine("<td>")
                    Dim sExtra As String = ""
                    If bCloseWindow = True Then
                        sb.AppendLine("<h2><a style=" & g & "clear:both;float:left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(directoryP.Name) & "</a></h2>")
                    Else
                        sb.AppendLine("<h2><a style=" & g & "clear:both;float:left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDir('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(directoryP.Name) & "</a></h2>")
                    End If
                    sb.AppendLine("</td>")
                    sb.AppendLine("<td width=" & g & "144px" & g & ">")
                    sb.AppendLine("<p>&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "RunDir('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconPlay & "</a>")
                    sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "AddLink('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconLink & "</a>")
                    sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconExplore & "</a>")
                    sb.AppendLine("</p>")
                    sb.AppendLine("</td>")
                    sb.AppendLine("</tr>")
                Else
                    ' Without bFolderPlay the choice depends on options.ini having been found.
                    ' Only then can bCloseWindow select GoDir.
                    If bIsOption = True Then
                        If bCloseWindow = True Then
                            sb.AppendLine("<tr>")
                            nZeileTop = nZeileTop + 32
                            sb.AppendLine("<td>")
                            sb.AppendLine("&nbsp;")
                            sb.AppendLine("</td>")
                            sb.AppendLine("<td>")
                            sb.AppendLine("<h2><a style=" & g & "clear: both; float: left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(directoryP.Name) & "</a></h2>")
                            sb.AppendLine("</td>")
                            sb.AppendLine("<td width=" & g & "144px" & g & ">")
                            sb.AppendLine("<p>&nbsp;&nbsp;<a  href=" & g & "#@" & g & " onClick=" & g & "RunDir('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconPlay & "</a>")
                            sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "AddLink('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconLink & "</a>")
                            sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconExplore & "</a>")
                            sb.AppendLine("</p>")
                            sb.AppendLine("</td>")
                            sb.AppendLine("</tr>")
                        Else
                            sb.AppendLine("<tr>")
                            nZeileTop = nZeileTop + 32
                            sb.AppendLine("<td>")
                            sb.AppendLine("&nbsp;")
                            sb.AppendLine("</td>")
                            sb.AppendLine("<td>")
                            sb.AppendLine("<h2><a style=" & g & "clear: both; float: left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDir('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(directoryP.Name) & "</a></h2>")
                            sb.AppendLine("</td>")
                            sb.AppendLine("<td width=" & g & "144px" & g & ">")
                            sb.AppendLine("<p>&nbsp;&nbsp;<a  href=" & g & "#@" & g & " onClick=" & g & "RunDir('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconPlay & "</a>")
                            sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "AddLink('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconLink & "</a>")
                            sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconExplore & "</a>")
                            sb.AppendLine("</p>")
                            sb.AppendLine("</td>")
                            sb.AppendLine("</tr>")
                        End If
                    Else
                        ' A folder without options.ini always links with GoDirClose, whatever
                        ' bCloseWindow says.
                        sb.AppendLine("<tr>")
                        nZeileTop = nZeileTop + 32
                        sb.AppendLine("<td>")
                        sb.AppendLine("&nbsp;")
                        sb.AppendLine("</td>")
                        sb.AppendLine("<td>")
                        sb.AppendLine("<h2><a style=" & g & "clear:both; float: left" & g & " href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconDir & System.Net.WebUtility.HtmlEncode(directoryP.Name) & "</a></h2>")
                        sb.AppendLine("</td>")
                        sb.AppendLine("<td width=" & g & "144px" & g & ">")
                        sb.AppendLine("<p>&nbsp;&nbsp;<a  href=" & g & "#@" & g & " onClick=" & g & "RunDir('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconPlay & "</a>")
                        sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "AddLink('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconLink & "</a>")
                        sb.AppendLine("&nbsp;&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(directoryP.FullName) & "')" & g & ">" & sIconExplore & "</a>")
                        sb.AppendLine("</p>")
                        sb.AppendLine("</td>")
                        sb.AppendLine("</tr>")
                    End If
                End If
            Next
            sb.AppendLine("")
            sb.AppendLine("</table>")
            sb.AppendLine("")
            ' Link files are removed from the file count here by a separate test. A .txt under
            ' 1024 bytes qualifies when its entire text is an existing directory.
            For Each File As FileInfo In files
                If File.Extension.ToLower = ".txt" Then
                    If File.Length < 1024 Then
                        ' Only trailing CR and LF are stripped, so "D:\Films" followed by a line
                        ' break still qualifies. A file with a second line does not, because the
                        ' embedded break stays in the path.
                        If Directory.Exists(System.IO.File.ReadAllText(File.FullName).TrimEnd(ControlChars.Cr, ControlChars.Lf)) Then
                            nAnzahlFiles = nAnzahlFiles - 1
                        End If
                    End If
                End If
            Next
            ' Nothing about files, including the rename prompt and the file list, is written when
            ' the adjusted count is zero or below.
            If nAnzahlFiles > 0 Then
                ' One file gets the singular heading without bulk actions. Two or more add
                ' rename/move actions unless the path ends in a backslash.
                If nAnzahlFiles = 1 Then
                    sb.AppendLine("<h1>eine Datei</h1>")
                    sb.AppendLine("<hr />")
                Else
                    sb.AppendLine("<h1>" & nAnzahlFiles & " Dateien</h1>")
                    If sPath.EndsWith("\") = False Then
                        sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "DoMultiRename('" & JsArg(sPath) & "')" & g & ">Alle Umbenennen</a>")
                        sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoMultiMove('" & JsArg(sPath) & "')" & g & ">Alle Verschieben</a>")
                        sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoMoveHere('" & JsArg(sPath) & "')" & g & ">Dateien hierher verschieben</a>")
                    End If
                    sb.AppendLine("<hr />")
                End If
                ' Reserves 50 more for the file heading before the list rows add their own height.
                nZeileTop = nZeileTop + 50
                Dim bProblem As Boolean = False
                For Each File As FileInfo In files
                    ' The check runs over every enumerated file, including system and link files.
                    ' One match is enough to ask the user once for the whole folder.
                    If File.Name.Contains("'") Or File.Name.Contains("  ") Or File.Name.Contains("&amp;") Or File.Name.Contains("&") Then
                        bProblem = True
                        Exit For
                    End If
                Next
                If bProblem Then
                    ' Renaming happens only after the user answers Yes; otherwise the names are
                    ' listed unchanged.
                    If MsgBox("Eine oder mehrere Dateinamen sind problematisch." & vbNewLine & vbNewLine &
                                  "Es ist besser die Dateien umzunennen.", vbYesNo, "Sub WriteFolder") = MsgBoxResult.Yes Then

                        For Each File As FileInfo In files
                            If File.Name.Contains("'") Or File.Name.Contains("  ") Or File.Name.Contains("&amp;") Or File.Name.Contains("&") Then
                                Dim ext As String = File.Extension
                                ' Splits off the extension at the last dot; a name without a dot
                                ' keeps its full length as the base.
                                Dim sNewName As String = File.Name.Substring(0, If(File.Name.LastIndexOf(".") >= 0, File.Name.LastIndexOf("."), File.Name.Length))
                                sNewName = sNewName.Replace("'", "`")
                                sNewName = sNewName.Replace("  ", " ")
                                ' "&amp;" is replaced before the bare "&", otherwise it would turn
                                ' into "andamp;". For example, "Rock & Roll's  Best.mp3" becomes
                                ' "Rock and Roll`s Best - renamed.mp3".
                                sNewName = sNewName.Replace("&amp;", "and")
                                sNewName = sNewName.Replace("&", "and")
                                ' The fixed suffix keeps the new name distinct from the old one
                                ' even if no replacement changed anything.
                                sNewName &= " - renamed" & ext
                                Try
                                    ' An existing target is deleted only after the user confirms;
                                    ' the dialog defaults to No.
                                    If System.IO.File.Exists(File.Directory.FullName & "\" & sNewName) AndAlso MsgBox(sNewName & vbNewLine & vbNewLine & "Diese Datei gibt es schon. Überschreiben?", vbYesNo Or vbDefaultButton2, "Datei überschreiben") = MsgBoxResult.Yes Then
                                        System.IO.File.Delete(File.Directory.FullName & "\" & sNewName)
                                    End If
                                    ' A failed rename, such as when the target still exists after
                                    ' the user declined, is swallowed and that file keeps its old
                                    ' name. The loop then continues with the next file.
                                    My.Computer.FileSystem.RenameFile(File.FullName, sNewName)
                                Catch
                                End Try
                            End If
                        Next
                        ' Re-enumerates with the same pattern so the list below shows the names as
                        ' they are now on disk.
                        files = di.GetFiles(searchString, searchDirOption)
                    End If
                End If

                ' The actual file entries are rendered by writeFileList from the possibly
                ' refreshed array, writing into both builders passed in.
                writeFileList(sb, sbFileList, files)
            End If

        Catch ex As Exception
            ' Any failure above resets the stored current path to "Start" before rendering the
            ' error page.
            SetValue("CurrentPath", "Start")
            ' Clears everything already in sb, including output written before this call, which is
            ' why a complete header and body start are rebuilt below.
            sb.Remove(0, sb.Length)
            WriteHeader(sb, sPath, New headerInfo(sFolderTitle, "1024,768", "normal", sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, "favicon.ico", "yes", "yes", "no"), True)
            sb.AppendLine("<BODY ONLOAD=" & g & "AppStart()" & g & ">")
            sb.AppendLine("<a name=" & g & "#_top" & g & "></a>")
            ' Decoding before encoding prevents double escaping: "A &amp; B" decodes to "A & B"
            ' and encodes back to "A &amp; B".
            sb.AppendLine("<H1>" & System.Net.WebUtility.HtmlEncode(System.Net.WebUtility.HtmlDecode(sFolderTitle)) & "</H1>")
            ' The back link targets the parent of di, or an empty path when di is a root, and
            ' always uses GoDirClose.
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(If(di.Parent Is Nothing, "", di.Parent.FullName)) & "')" & g & ">Zurück</a>")
            sb.AppendLine("<h2>Error: " & sExtension & "</h2><p>" & ex.Message & "</p>")
            ' Flags the failure in module state so code outside this method can tell an error page
            ' was produced instead of a listing.
            bFolderError = True
        End Try

    End Sub

End Module
