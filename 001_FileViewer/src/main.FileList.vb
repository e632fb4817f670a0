Imports System.IO
Imports System.Net
Imports System.Text

Partial Module main

#Region "Functions"

    'Schreibt Dateiliste

    Private Sub writeFileList(ByRef sb As StringBuilder, ByRef sbFileList As StringBuilder, ByRef oFiles() As FileInfo)

        ' Starts empty, so the first entry that passes the header test always opens a group. It
        ' holds the upper-cased first character of the last group that got a header row.
        Dim strCurLetter As String = ""
        Dim oFile As FileInfo
        Dim strName As String, nCounter As Integer
        Dim bIgnoreFile As Boolean
        Dim strFile As String = ""
        ' Set once a "#" header is written, so a run of names beginning with digits shares that
        ' one header. Any letter group clears it again.
        Dim bLetterDone As Boolean = False
        ' Decides only whether the file row is written. The letter header above and the image
        ' preview below do not depend on it.
        Dim bUseFile As Boolean
        Dim bIsFileLink As Boolean
        Dim bIsFolder As Boolean
        ' Only used when bFolderIndexFile is set. False marks a small .txt that points at an
        ' existing directory, and such an entry gets no letter header.
        Dim bFolderFound As Boolean

        ' Chr(34) is the double quote, so these build attribute values such as src="lnk.png". The
        ' finished tags go into module fields that the row code below reads, and they are rebuilt
        ' on every call.
        sIconLnk = "<img src=" & Chr(34) & "lnk.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Verknüpfung" & Chr(34) & ">"
        sIconLuft = "<img src=" & Chr(34) & "luft.png" & Chr(34) & " width=" & Chr(34) & "32" & Chr(34) & " height=" & Chr(34) & "32" & Chr(34) & "  border=" & Chr(34) & "0" & Chr(34) & " title=" & Chr(34) & "Unbekannte Datei" & Chr(34) & ">"

        ' The table border color follows the folder text color that GetFolderInfo loaded.
        sb.AppendLine("<table " & "width=" & Chr(34) & "100%" & Chr(34) & " border=" & Chr(34) & "0" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " bordercolor=" & Chr(34) & sFolderTextColor & Chr(34) & ">")
        ' nCounter numbers every entry, ignored ones included. It becomes the row id TRNAME<n>,
        ' the link id FILE<n> and the first RunFile argument, so these ids are unique within one
        ' table but may skip numbers.
        nCounter = 0
        For Each oFile In oFiles

            nCounter += 1
            ' The 1001st entry ends the loop, so one table holds at most 1000 entries. The closing
            ' table tag is still written after the loop.
            If nCounter > 1000 Then
                Exit For
            End If

            ' A failure on one entry, such as an unreadable .txt, becomes an error row, and the
            ' loop goes on with the next file.
            Try
                ' The display name turns "My_Song.txt" into "My Song". The ".txt" test is
                ' case-sensitive, so "NOTES.TXT" keeps its extension in the label.
                strName = oFile.Name.Replace("_", " ")
                If strName.EndsWith(".txt") Then
                    strName = strName.Substring(0, strName.Length - 4)
                End If
                strFile = oFile.Name

                ' These names are compared in lowercase and produce no row, header or preview,
                ' though each still used up a counter value.
                bIgnoreFile = (oFile.Name.ToLower = "options.ini") Or _
                                (oFile.Name.ToLower = "thumbs.db") Or _
                                (oFile.Name.ToLower = "desktop.ini")

                'soll ausgeblendet werden?
                If bIgnoreFile = False Then

                    'Initialisiert
                    bIsFileLink = False
                    ' Reset for each entry, because the flags are declared once outside the loop.
                    bIsFolder = False

                    '***********************
                    'Blöcke einfügen (z.B. A, B, C....) wenn Funktion aktiv
                    '***********************
                    If bFolderIndexFile = True Then

                        ' An entry gets a header by default. A .txt under 1024 bytes whose text
                        ' names an existing directory, once trailing CR and LF are removed, does
                        ' not. For example, "Music.txt" holding "D:\Music" plus a line break is
                        ' skipped for headers.
                        bFolderFound = True

                        'Nur wenn eine .txt Datei
                        '+ nur wenn sie nicht größer als 1 KB ist
                        If oFile.Extension.ToLower = ".txt" Then
                            If oFile.Length < 1024 Then
                                ' Only trailing line breaks are trimmed. Any other character
                                ' around the path makes the directory test fail, and the entry
                                ' then counts for a header.
                                If System.IO.Directory.Exists(File.ReadAllText(oFile.FullName).TrimEnd(ControlChars.Cr, ControlChars.Lf)) Then
                                    bFolderFound = False
                                End If
                            End If
                        End If

                        'Neuer Anfangchar oder handelt es sich um einen Ordner?
                        If oFile.Name.Substring(0, 1).ToUpper <> strCurLetter And bFolderFound Then
                            strCurLetter = oFile.Name.Substring(0, 1).ToUpper

                            ' A digit leaves bLetterDone as it is. Trace "1a", "2b", "Cx": "1"
                            ' writes "#" and sets the flag, "2" writes nothing, and "C" clears the
                            ' flag and writes "C".
                            If Not IsNumeric(strCurLetter) Then
                                bLetterDone = False
                            End If

                            ' When a second digit group follows the first, the whole header row is
                            ' left out, the <tr> included.
                            If Not bLetterDone = True Then

                                sb.AppendLine("<tr>")
                                ' Each header row adds 32 to the running offset nZeileTop. The
                                ' entries recorded in sbFileList carry this offset.
                                nZeileTop += 32

                                ' An "@" header only links back to the top. The letter branch
                                ' below also gives its cell a name anchor equal to the letter.
                                If strCurLetter = "@" Then
                                    sb.AppendLine("<td><h2><a href=" & Chr(34) & "#_top" & Chr(34) & ">" & strCurLetter & "</a></h2></td>")
                                ElseIf IsNumeric(strCurLetter) Then
                                    If Not bLetterDone = True Then
                                        sb.AppendLine("<td><h2><a href=" & Chr(34) & "#_top" & Chr(34) & ">" & "#" & "</a></h2></td>")
                                        bLetterDone = True
                                    End If
                                Else
                                    sb.AppendLine("<td><h2><a name=" & Chr(34) & strCurLetter.ToUpper & Chr(34) & "href=" & Chr(34) & "#_top" & Chr(34) & ">" & strCurLetter & "</a></h2></td>")
                                End If

                                ' Four empty cells and a link to the top pad the header to six
                                ' cells. File, preview and error rows are the same width.
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td><a href=" & Chr(34) & "#_top" & Chr(34) & ">" & sIconTop & "</a></td>")
                                sb.AppendLine("</tr>")

                            End If

                        End If

                    End If
                    '***********************

                    '***********************
                    'Datei!
                    '***********************
                    bUseFile = True

                    ' A single-line .txt that names an existing directory, or whose line contains
                    ' an apostrophe, gets no file row. Empty and multi-line files stay visible,
                    ' because their line count is not 1.
                    If oFile.Extension.ToLower = ".txt" Then
                        'Lese mehere Ordner-Namen oder nur ein Name?
                        Dim sr As New StreamReader(oFile.FullName)
                        Dim strLine As String = ""
                        Dim ar As New ArrayList

                        Do
                            strLine = sr.ReadLine
                            If Not strLine Is Nothing Then
                                ar.Add(strLine)
                            End If
                        Loop Until strLine Is Nothing
                        sr.Close()

                        ' Only a file of exactly one line can point somewhere, so only that lone
                        ' line is tested.
                        If ar.Count = 1 Then
                            For Each item In ar
                                If IO.Directory.Exists(item.ToString()) Then
                                    bUseFile = False
                                End If
                                If item.ToString().Contains("'") Then
                                    bUseFile = False
                                End If
                            Next
                        Else
                            bUseFile = True
                        End If

                    End If

                    ' Applies to every entry type. An apostrophe in the full path, two spaces in a
                    ' row in the name, or "&" in the name hides the file row. The image preview
                    ' below is decided separately.
                    If oFile.FullName.Contains("'") Or oFile.Name.Contains("  ") Or oFile.Name.Contains("&") Then
                        bUseFile = False
                    End If
                    '***********************

                    If bUseFile = True Then

                        '***********************
                        'Neue Zeile (Start)
                        '***********************
                        sb.AppendLine("<tr id=" & Chr(34) & "TRNAME" & nCounter.ToString & Chr(34) & ">")
                        ' Each file row adds 40 to nZeileTop before anything from this row is
                        ' recorded.
                        nZeileTop += 40
                        '***********************
                        'Icon-CSS ... hier ohne Icon
                        '***********************
                        sb.AppendLine("<td></td>")
                        '************************************
                        'LINK    (nur wenn txt-Link vorhanden)
                        '************************************
                        If oFile.Extension.ToLower = ".txt" Then

                            ' The file is read a second time, because the list from the check
                            ' above is scoped to that block.
                            Dim strLine As String = ""
                            Dim ar As New ArrayList

                            Using sr As New StreamReader(oFile.FullName)
                                Do
                                    strLine = sr.ReadLine
                                    If Not strLine Is Nothing Then
                                        ar.Add(strLine)
                                    End If
                                Loop Until strLine Is Nothing
                            End Using

                            ' Single-line files that named a directory were hidden above. In the
                            ' normal case the directory test below therefore passes, and only the
                            ' file test decides the layout.
                            If ar.Count = 1 Then

                                'nur den ersten Datenbock prüfen
                                For Each item In ar
                                    If Not IO.Directory.Exists(item.ToString()) Then
                                        Dim strItem As String = JsArg(item.ToString())
                                        ' The line names an existing file. The label plays that
                                        ' target through RunFile under the .txt's display name.
                                        ' Play and show act on the .txt itself, and explore acts
                                        ' on the target.
                                        If IO.File.Exists(item.ToString()) Then

                                            bIsFileLink = True
                                            'Das ist also "Blumentopf - Hoffnung.mp3" 
                                            '(Wurde mit AddLink mit anderem Namen nur im Index kopiert)
                                            sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "RunFile('" & nCounter.ToString & "," & strItem & "')" & Chr(34) & ">" & sIconNote & strName & "</a></td>")

                                            ' In this layout the blank cell comes before play.
                                            ' Other branches put play second and the AddLink or
                                            ' blank cell third.
                                            sb.AppendLine("<td>" & sIconLuft & "</td>")

                                            sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                            sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                            sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & strItem & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")

                                            'für Überblicks-Seite
                                            If item.ToString.ToLower.EndsWith(".mp3") Then
                                                ' Only .mp3 targets go to the overview list, as
                                                ' "counter,offset,path". With nZeileTop at 480
                                                ' before this row, counter 12 and target "C:\a.mp3",
                                                ' the line is "12,520,C:\a.mp3".
                                                sbFileList.AppendLine(nCounter.ToString & "," & nZeileTop.ToString & "," & item.ToString)
                                            End If

                                            bIsFolder = True

                                        Else


                                            ' The line names neither a folder nor a file, so the
                                            ' .txt itself is shown, labeled with its real name
                                            ' including the extension.
                                            sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLuft & oFile.Name & "</a></td>")
                                            sb.AppendLine("<td>" & sIconLuft & "</td>")

                                            sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                            sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                            sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & strItem & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")
                                        End If
                                    End If
                                Next
                            Else
                                'Das Einzige was bleibt. (Wenn .txt aber keinen Ordner-Namen hat z.B. News.txt;Beides)
                                sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconLuft & oFile.Name & "</a></td>")
                                ' Empty and multi-line .txt files get this layout. It has no blank
                                ' cell, it offers AddLink, and it keeps five cells after the icon
                                ' cell.
                                sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")
                            End If


                        Else

                            ' The extension is compared in lowercase, so ".MP3" and ".mp3" take
                            ' the same branch.
                            Select Case oFile.Extension.ToLower
                                ' Images and code files open in the viewer through DoShowFile
                                ' instead of being started.
                                Case ".css", ".php", ".as", ".jpg", ".png", ".bmp"
                                    'Bilder/Programm-Dateien
                                    sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconLuft & strName & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                    If Not bIsFolder Then
                                        sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                    Else
                                        sb.AppendLine("<td>" & sIconLuft & "</td>")
                                    End If

                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")

                                ' Shortcuts are started with RunProcess. The label drops the last
                                ' four characters of the display name, which removes ".lnk".
                                Case ".lnk"

                                    sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "RunProcess('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconLnk & strName.Substring(0, strName.Length - 4) & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                    If Not bIsFolder Then
                                        sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                    Else
                                        sb.AppendLine("<td>" & sIconLuft & "</td>")
                                    End If
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")

                                ' These types are also started through RunProcess, but they keep
                                ' their full display name as the label.
                                Case ".exe", ".url", ".hta", ".vbs", ".swf", ".pdf"

                                    sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "RunProcess('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconLuft & strName & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                    If Not bIsFolder Then
                                        sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                    Else
                                        sb.AppendLine("<td>" & sIconLuft & "</td>")
                                    End If
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")

                                ' Only .mp3 rows carry a Title attribute with the full path. They
                                ' are also the only direct files written to sbFileList.
                                Case ".mp3"

                                    sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "RunFile('" & nCounter.ToString & "," & JsArg(oFile.FullName) & "' )" & Chr(34) & " Title=" & Chr(34) & oFile.FullName & Chr(34) & ">" & sIconNote & strName & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                    If Not bIsFolder Then
                                        sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                    Else
                                        sb.AppendLine("<td>" & sIconLuft & "</td>")
                                    End If
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")


                                    'für Überblicks-Seite
                                    sbFileList.AppendLine(nCounter.ToString & "," & nZeileTop.ToString & "," & oFile.FullName)

                                ' These media play through RunFile like .mp3, but they are not
                                ' written to sbFileList, so the overview list holds only .mp3
                                ' entries.
                                Case ".wma", ".m3u", ".wav", ".mp4", ".flv", ".m4a", ".avi", ".mpg", ".webm", ".wmv"
                                    'Video/ audio
                                    sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "RunFile('" & nCounter.ToString & "," & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconNote & strName & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                    If Not bIsFolder Then
                                        sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                    Else
                                        sb.AppendLine("<td>" & sIconLuft & "</td>")
                                    End If
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")

                                ' Any other extension, ".gif" included, opens in the viewer.
                                Case Else
                                    'Sonstige
                                    sb.AppendLine("<td><a id=" & Chr(34) & "FILE" & nCounter.ToString & Chr(34) & " href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconLuft & strName & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AppendFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconPlay & "</a></td>")
                                    If Not bIsFolder Then
                                        sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "AddLink('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconLink & "</a></td>")
                                    Else
                                        sb.AppendLine("<td>" & sIconLuft & "</td>")
                                    End If
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">" & sIconShow & "</a></td>")
                                    sb.AppendLine("<td><a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "Explore('" & JsArg(oFile.FullName) & "' )" & Chr(34) & ">" & sIconExplore & "</a></td>")

                            End Select

                        End If
                        ' Closes the file row for every branch above.
                        sb.AppendLine("</tr>")

                    End If

                    '***********************
                    'Bilder anzeigen
                    '***********************
                    Select Case oFile.Extension.ToLower
                        ' Depends only on the extension and bFolderShowImages, not on bUseFile. An
                        ' image whose row was hidden above therefore still gets a preview. A
                        ' ".gif" gets a preview even though its file row took the default branch.
                        Case ".jpg", ".png", ".bmp", ".gif"
                            'Bilder/Programm-Dateien
                            If bFolderShowImages = True Then
                                ' A preview row adds 340 to nZeileTop.
                                nZeileTop += 340
                                sb.AppendLine("<tr>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td>")
                                sb.AppendLine("<a href=" & Chr(34) & "#@" & Chr(34) & " onClick=" & Chr(34) & "DoShowFile('" & JsArg(oFile.FullName) & "')" & Chr(34) & ">")
                                ' The src is the raw full path from FileInfo. Unlike the onClick
                                ' arguments, it is not passed through JsArg.
                                sb.AppendLine("<img src=" & Chr(34) & oFile.FullName & Chr(34) & " width=" & Chr(34) & "450px" & Chr(34) & "height=" & Chr(34) & "300px" & Chr(34) & " border=" & Chr(34) & "0px" & Chr(34) & " title=" & Chr(34) & oFile.FullName & Chr(34) & " />")
                                sb.AppendLine("</a>")
                                sb.AppendLine("</td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("<td></td>")
                                sb.AppendLine("</tr>")
                            End If
                        Case Else
                    End Select

                End If

            Catch ex As Exception

                ' The error row shows the exception message in its second cell. It leaves
                ' nZeileTop unchanged, so offsets recorded later do not count this row.
                sb.AppendLine("<tr>")
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td>" & ex.Message & "</td>")
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td></td>")
                sb.AppendLine("</tr>")
            End Try

        Next

        ' Written once the loop ends, including when the 1000-entry limit stopped it.
        sb.AppendLine("</table>")

    End Sub
#End Region

End Module
