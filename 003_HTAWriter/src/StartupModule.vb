Imports System.IO
Imports System.Net

Module StartupModule
    ''' <summary>
    ''' Shared state between the tag readers and the page writer. GetId3Tag and GetM3uTag set these
    ''' fields, and GoDir reads them while writing each file row. song is the path later passed to
    ''' Explore. artist and album are HTML cell text, with "&amp;nbsp;" standing for an empty cell.
    ''' </summary>
    Private song, album, artist As String
    ''' <summary>
    ''' Search text from a DOCMD launch, kept only for this run. When it is not empty, GoDir uses it
    ''' as a recursive search pattern and also puts it back into the page's input box.
    ''' </summary>
    Dim sLastDoCmd As String = ""

    ''' <summary>
    ''' Rejoins the arguments with a space before each one, so "GoDir C:\My Music" becomes " GoDir
    ''' C:\My Music". The generated script passes paths unquoted, so a path containing single spaces
    ''' arrives split across arguments, and this rejoin restores it. The keyword tests below
    ''' therefore include the leading space, which is why the text after them starts at index 7 ("
    ''' GODIR ", " DOCMD ") or 9 (" RUNFILE ").
    ''' </summary>
    Function Main(ByVal CmdArgs() As String) As Integer
        Dim sComLine As String
        Dim i As Integer
        sComLine = ""
        For i = 0 To UBound(CmdArgs)
            sComLine = sComLine & " " & CmdArgs(i)
        Next i
        ' The first true case wins. A keyword followed by an argument matches here because of its
        ' trailing space. A bare keyword, such as "GoDir" with nothing after it, has no trailing
        ' space and falls through to Case Else.
        Select Case True
            ' No arguments at all: GoDir("") writes the drive list.
            Case sComLine = ""
                GoDir("")
            ' The search text is stored before GoDir runs so that the listing and the input box
            ' can use it. The directory comes from the registry value written by GoDir; if that
            ' value is missing, the string "Default" is passed on as the path.
            Case sComLine.ToUpper.StartsWith(" DOCMD ")
                sLastDoCmd = sComLine.Substring(7, sComLine.Length - 7)
                GoDir(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Valsano\HTAWriter", "LastPath", "Default"))
            Case sComLine.ToUpper.StartsWith(" GODIR ")
                GoDir(sComLine.Substring(7, sComLine.Length - 7))
            ' The player is chosen by the last three characters of the whole command line, or four
            ' for MPEG, compared case-insensitively. For example, " RunFile C:\a.mp3" ends in
            ' "MP3". Any other ending shows the path in a message box.
            Case sComLine.ToUpper.StartsWith(" RUNFILE ")
                Select Case True
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "MP3"
                        ' Reads the tag only for its side effect on the shared fields; the player
                        ' is then started with the same path.
                        GetId3Tag(sComLine.Substring(9, sComLine.Length - 9))
                        PlayMp3(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "M3U"
                        PlayMp3(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "AVI"
                        PlayAvi(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "FLV"
                        PlayAvi(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "WMV"
                        PlayAvi(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "MOV"
                        PlayAvi(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 4, 4).ToUpper = "MPEG"
                        PlayAvi(sComLine.Substring(9, sComLine.Length - 9))
                    Case sComLine.Substring(sComLine.Length - 3, 3).ToUpper = "MPG"
                        PlayAvi(sComLine.Substring(9, sComLine.Length - 9))
                    Case Else
                        MsgBox(sComLine.Substring(9, sComLine.Length - 9))
                End Select
            ' A bare keyword: the leading space added by the join is removed so the whole line can
            ' be compared with "GODIR" and the other keywords.
            Case Else
                If sComLine.StartsWith(" ") Then
                    sComLine = sComLine.Substring(1, sComLine.Length - 1)
                End If
                Select Case sComLine.ToUpper
                    ' Happens when the input box was empty. sLastDoCmd stays "", so the last
                    ' directory is shown again without a search.
                    Case "DOCMD"
                        GoDir(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Valsano\HTAWriter", "LastPath", "Default"))
                    ' Comes from a parent link with an empty path, so the drive list is shown.
                    Case "GODIR"
                        GoDir("")
                    ' Shows the last stored directory again. That is "" after the drive list was
                    ' shown, which leads back to the drive list.
                    Case "GOBACK"
                        GoDir(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Valsano\HTAWriter", "LastPath", "Default"))
                    Case Else
                        MsgBox(">" & sComLine & "<")
                End Select
        End Select
        ' The exit code is 0 on every path.
        Return 0
    End Function

    ''' <summary>
    ''' Writes a complete HTA page next to the executable and opens it in the Windows HTML
    ''' Application host. Every link in the page starts this executable again through the script
    ''' subs, so each navigation is a new process that overwrites the same file. An empty path means
    ''' the drive list.
    ''' </summary>
    Private Sub GoDir(ByVal path As String)
        Dim sAppName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim sFileName As String
        Dim Match As String = ""
        Dim q As String

        ' For example, C:\Tools\HTAWriter.exe produces C:\Tools\HTAWriter.hta.
        sFileName = AppDomain.CurrentDomain.BaseDirectory & sAppName.Substring(0, sAppName.LastIndexOf(".")) & ".hta"

        q = Chr(34)
        ' FileMode.Create empties any earlier page, so the seek to the end below lands at position
        ' 0 and the page is rebuilt from scratch.
        Dim objFileStream As New FileStream(sFileName, FileMode.Create, FileAccess.Write)
        Dim objStreamWriter As New StreamWriter(objFileStream)
        Dim i As Integer = 0
        objStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
        'Write to the file
        objStreamWriter.WriteLine("<HTML>")
        objStreamWriter.WriteLine("<HEAD>")
        objStreamWriter.WriteLine("<TITLE>HTA-Writer</TITLE>")
        ' The embedded VBScript holds the callbacks used by the onClick handlers. GoDir, GoBack
        ' and DoCmd close the window after starting the executable, because the new process opens
        ' a fresh page. RunFile leaves the window open while the player runs.
        objStreamWriter.WriteLine("<SCRIPT LANGUAGE=" & q & "VBScript" & q & ">")
        objStreamWriter.WriteLine("Option Explicit")
        objStreamWriter.WriteLine("On Error Resume Next")
        objStreamWriter.WriteLine("Dim FS, WSH")
        objStreamWriter.WriteLine("Set FS = CreateObject(" & q & "Scripting.FileSystemObject" & q & ")")
        objStreamWriter.WriteLine("Set WSH = CreateObject(" & q & "Wscript.Shell" & q & ")")
        objStreamWriter.WriteLine("Public Sub Explore(ByVal Datei)")
        objStreamWriter.WriteLine("WSH.Run(" & q & "Explorer.exe /e,/select," & q & " & Datei)")
        objStreamWriter.WriteLine("End Sub")
        objStreamWriter.WriteLine("Public Sub GoDir(ByVal Datei)")
        ' Datei is appended outside the quotes, so its spaces split it into several arguments;
        ' Main joins them back together.
        objStreamWriter.WriteLine("WSH.Run " & q & AppDomain.CurrentDomain.BaseDirectory & sAppName & " GoDir " & q & " & Datei")
        objStreamWriter.WriteLine("Window.close")
        objStreamWriter.WriteLine("End Sub")
        objStreamWriter.WriteLine("Public Sub GoBack()")
        objStreamWriter.WriteLine("WSH.Run " & q & AppDomain.CurrentDomain.BaseDirectory & sAppName & " GoBack " & q)
        objStreamWriter.WriteLine("Window.close")
        objStreamWriter.WriteLine("End Sub")
        objStreamWriter.WriteLine("Public Sub RunFile(ByVal Datei)")
        objStreamWriter.WriteLine("WSH.Run " & q & AppDomain.CurrentDomain.BaseDirectory & sAppName & " RunFile " & q & " & Datei")
        objStreamWriter.WriteLine("End Sub")
        objStreamWriter.WriteLine("Public Sub DoCmd(ByVal Befehl)")
        objStreamWriter.WriteLine("WSH.Run " & q & AppDomain.CurrentDomain.BaseDirectory & sAppName & " DoCmd " & q & " & Befehl")
        objStreamWriter.WriteLine("Window.close")
        objStreamWriter.WriteLine("End Sub")
        objStreamWriter.WriteLine("Public Sub AppStart()")
        ' AppStart runs from BODY ONLOAD and sets the window size.
        objStreamWriter.WriteLine("Window.resizeTo 860, 680")
        objStreamWriter.WriteLine("End Sub")
        objStreamWriter.WriteLine("</SCRIPT>")

        objStreamWriter.WriteLine("<style type=" & q & "text/css" & q & ">")
        objStreamWriter.WriteLine("<!--")
        objStreamWriter.WriteLine("body,td,th {color: #FFCC00;" & vbTab & "font-family: Arial, Helvetica, sans-serif;}")
        objStreamWriter.WriteLine("body {background-color: #333333;}")
        objStreamWriter.WriteLine("a:link {color: #FFFF00;text-decoration: none;}")
        objStreamWriter.WriteLine("a:visited {color: #FFCC00;text-decoration: none;}")
        objStreamWriter.WriteLine("a:hover {color: #FFFFCC;text-decoration: none;}")
        objStreamWriter.WriteLine("a:active {color: #FFFFFF;text-decoration: none;}")
        objStreamWriter.WriteLine("-->")
        objStreamWriter.WriteLine("</style>")
        objStreamWriter.WriteLine("<meta http-equiv=" & q & "Content-Type" & q & " content=" & q & "text/html; charset=utf-8" & q & " />")
        objStreamWriter.WriteLine("<link href=" & q & "file:///c:/temp/all.css" & q & " rel=" & q & "stylesheet" & q & " type=" & q & "text/css" & q & ">")

        objStreamWriter.WriteLine("</HEAD>")
        objStreamWriter.WriteLine("<BODY ONLOAD=" & q & "AppStart()" & q & ">")

        objStreamWriter.WriteLine("<a name=" & q & "_top" & q & "></a>")
        ' The path goes into the heading as raw text, without HTML encoding.
        objStreamWriter.WriteLine("<H1>" & path & "</H1>")

        objStreamWriter.WriteLine("<form id=" & q & "form1" & q & " name=" & q & "form1" & q & " method=" & q & "get" & q & " action=" & q & "C:\Users\Syvilin\Desktop\Form1.html" & q & ">")
        ' The Suchen link passes this box's value to DoCmd, which starts the executable again with
        ' "DoCmd <text>". That text becomes sLastDoCmd and is written back into this box.
        objStreamWriter.WriteLine("<input type=" & q & "text" & q & " name=" & q & "Eingabe" & q & " id=" & q & "Eingabe" & q & " value=" & q & sLastDoCmd & q & " />")
        objStreamWriter.WriteLine("<a href=" & q & "#@" & q & " onClick=" & q & "DoCmd(form1.Eingabe.value)" & q & ">Suchen</a>")
        objStreamWriter.WriteLine("</form>")

        ' There are three outcomes: an existing directory gets a listing, a missing one gets an
        ' error with a back link, and an empty path gets the drive list.
        If "" <> path Then
            If Directory.Exists(path) Then
                ' Only directories that exist are stored as LastPath, so GoBack and DOCMD always
                ' return to the last valid one.
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Valsano\HTAWriter", "LastPath", path)
                objStreamWriter.WriteLine("<table width=" & q & "800" & q & " border=" & q & "0" & q & " cellspacing=" & q & "0" & q & " cellpadding=" & q & "0" & q & ">")
                objStreamWriter.WriteLine("<tr>")

                ' Builds an A to Z jump bar (Chr(65) is "A"). Each link targets the anchor of a
                ' letter heading written in the file table below; a letter with no files has no
                ' matching anchor.
                For i = 0 To 25
                    objStreamWriter.WriteLine(" <td align=" & q & "center" & q & "><a href=" & q & "#" & Chr(65 + i) & q & "><strong>_" & Chr(65 + i) & "_</strong></a></td>")
                Next
                objStreamWriter.WriteLine("</tr>")
                objStreamWriter.WriteLine("</table>")

                Dim SEARCHPATTERN = "*"
                Dim di As New DirectoryInfo(path)
                Try
                    ' Links to the parent folder. For a drive root Parent is Nothing, so reading
                    ' FullName throws, and the catch writes a Top link to the drive list instead.
                    objStreamWriter.WriteLine("<p><a href=" & q & "#@" & q & " onClick=" & q & "GoDir('" & di.Parent.FullName & "')" & q & ">" & di.Parent.FullName & "</a></p>")
                Catch ex As Exception
                    objStreamWriter.WriteLine("<p><a href=" & q & "#@" & q & " onClick=" & q & "GoDir('')" & q & ">Top</a></p>")
                End Try
                'Find stuff
                Dim MyDirs() As DirectoryInfo
                Dim MyFiles() As FileInfo
                Dim dir As DirectoryInfo
                Dim Datei As FileInfo
                Dim SearchOption As IO.SearchOption

                SearchOption = IO.SearchOption.TopDirectoryOnly
                ' With a search term, the listing becomes a recursive search that uses the term as
                ' a wildcard pattern, such as "*.mp3". Without one, it lists everything ("*") in
                ' the top folder only.
                If sLastDoCmd <> "" Then
                    SearchOption = IO.SearchOption.AllDirectories
                    SEARCHPATTERN = sLastDoCmd
                End If
                Try
                    If SearchOption = IO.SearchOption.AllDirectories Then
                        Dim FoundDirs As New List(Of DirectoryInfo), FoundFiles As New List(Of FileInfo)
                        ' FindAll is used here rather than GetFiles with AllDirectories, so an
                        ' unreadable subfolder is skipped instead of ending the whole search.
                        FindAll(di, SEARCHPATTERN, FoundDirs, FoundFiles)
                        MyDirs = FoundDirs.ToArray()
                        MyFiles = FoundFiles.ToArray()
                    Else
                        MyDirs = di.GetDirectories(SEARCHPATTERN, SearchOption)
                        MyFiles = di.GetFiles(SEARCHPATTERN, SearchOption)
                    End If
                    For Each dir In MyDirs
                        ' A path with an apostrophe would end the single-quoted script string
                        ' inside onClick. Such folders therefore get a link that calls RunFile('')
                        ' instead of GoDir with their path.
                        If dir.FullName.IndexOf("'") >= 0 Then
                            objStreamWriter.WriteLine("<p><a href=" & q & "#@" & q & " onClick=" & q & "RunFile('')" & q & ">" & dir.Name & "</a></p>")
                        Else
                            objStreamWriter.WriteLine("<p><a href=" & q & "#@" & q & " onClick=" & q & "GoDir('" & dir.FullName & "')" & q & ">" & dir.Name & "</a></p>")
                        End If
                    Next
                    objStreamWriter.WriteLine("<table width=" & q & "800" & q & " border=" & q & "1" & q & " cellspacing=" & q & "0" & q & " bordercolor=" & q & "#749DFC" & q & ">")
                    For Each Datei In MyFiles
                        ' A heading row with a letter anchor is written whenever the upper-cased
                        ' first character differs from the previous file's. If the order later
                        ' returns to a letter, for example in recursive results gathered folder by
                        ' folder, that letter gets a second heading.
                        If Datei.Name.Substring(0, 1).ToUpper <> Match Then
                            Match = Datei.Name.Substring(0, 1).ToUpper
                            objStreamWriter.WriteLine("<tr>")
                            objStreamWriter.WriteLine("<td><h2><a name=" & q & Match.ToUpper & q & ">" & Match & "</a></h2></td>")
                            objStreamWriter.WriteLine("<td>&nbsp;</td>")
                            objStreamWriter.WriteLine("<td>&nbsp;</td>")
                            objStreamWriter.WriteLine("<td>&nbsp;</td>")
                            objStreamWriter.WriteLine("<td><a href=" & q & "#_top" & q & ">Top</a></td>")
                            objStreamWriter.WriteLine("</tr>")
                        End If
                        objStreamWriter.WriteLine("<tr>")
                        Dim FileName As String
                        Dim FullFileName As String
                        Dim Stars As String
                        Dim Bild As String
                        ' Underscores are shown as spaces in the visible name only.
                        FileName = Datei.Name.Replace("_", " ")
                        FullFileName = ""
                        ' Files whose path contains an apostrophe keep an empty FullFileName, so
                        ' their RunFile link passes ''.
                        If Datei.FullName.IndexOf("'") < 0 Then
                            FullFileName = Datei.FullName
                        End If
                        Stars = "&nbsp;"
                        ' The defaults are reset for every row, before the tag readers may
                        ' overwrite them.
                        song = FullFileName
                        album = "&nbsp;"
                        artist = "&nbsp;"
                        Select Case True
                            Case Datei.Extension.ToUpper = ".MP3"
                                'Bei der Ausfuehungszeit: Mp3 Version 1
                                GetId3Tag(Datei.FullName)
                            Case Datei.Extension.ToUpper = ".M3U"
                                ' Removes the four-character ".m3u". Everything from the first "#"
                                ' to the end becomes the rating, with each "#" replaced by a star
                                ' image. For example, "Best_Of##.m3u" shows the name "Best Of" and
                                ' two stars. The test is > 0, so a name that starts with "#" gets
                                ' no stars.
                                FileName = FileName.Substring(0, FileName.Length - 4)
                                If FileName.IndexOf("#") > 0 Then
                                    Bild = "<img src=" & q & "C:\Users\Syvilin\Pictures\star.gif" & q & " width=" & q & "18" & q & " height=" & q & "18" & q & ">"
                                    Stars = FileName.Substring(FileName.IndexOf("#"), FileName.Length - FileName.IndexOf("#")).Replace("#", Bild)
                                    FileName = FileName.Replace("#", "")
                                End If
                                ' Replaces song, artist and album with values taken from the
                                ' playlist's contents.
                                GetM3uTag(Datei.FullName)
                        End Select
                        ' song goes inside a single-quoted Explore argument. This check is needed
                        ' again because GetId3Tag and GetM3uTag set song themselves, regardless of
                        ' the apostrophe check on FullFileName.
                        If song.IndexOf("'") >= 0 Then
                            song = ""
                        End If
                        objStreamWriter.WriteLine("<td>" & Stars & "</td>")
                        objStreamWriter.WriteLine("<td><a href=" & q & "#@" & q & " onClick=" & q & "RunFile('" & FullFileName & "')" & q & ">" & FileName & "</a></td>")
                        Select Case True
                            ' For JPG files, the artist column shows the picture itself.
                            Case Datei.Extension.ToUpper = ".JPG"
                                artist = "<img src=" & q & Datei.FullName & q & " />"
                        End Select
                        objStreamWriter.WriteLine("<td>" & artist & "</td>")
                        objStreamWriter.WriteLine("<td>" & album & "</td>")
                        ' Explore opens Explorer with the song's path selected. The path is
                        ' HTML-encoded because it sits inside an attribute.
                        objStreamWriter.WriteLine("<td><a href=" & q & "#@" & q & " onClick=" & q & "Explore('" & WebUtility.HtmlEncode(song) & "')" & q & ">.</a></td>")
                        objStreamWriter.WriteLine("</tr>")
                    Next 'MyFiles()
                    objStreamWriter.WriteLine("</table>")
                Catch ex As Exception
                    ' An error while listing ends up as text in the page, so a page is still
                    ' written and opened.
                    objStreamWriter.WriteLine(ex.Message)
                End Try
            Else

                ' The directory does not exist; the page shows the path and a back link to the
                ' last stored directory.
                objStreamWriter.WriteLine("<p>Verzeichnis existiert nicht</p>")
                objStreamWriter.WriteLine("<p>" & path & "</p>")
                objStreamWriter.WriteLine("<p><a href=" & q & "#@" & q & " onClick=" & q & "GoBack()" & q & ">Zur&uuml;ck</a></p>")

            End If
        Else
            ' Stores "" so that a later GoBack or DOCMD returns to this drive list.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Valsano\HTAWriter", "LastPath", path)

            objStreamWriter.WriteLine("<h1>Laufwerke auf " & My.Computer.Name & "</h1>")
            objStreamWriter.WriteLine("<div id=" & q & "drives" & q & ">")

            objStreamWriter.WriteLine("<ul>")
            ' Reading AvailableFreeSpace throws for a drive that is not ready, such as an empty
            ' disc drive. Groesse then stays "", and the drive is still listed.
            For Each Laufwerk As DriveInfo In DriveInfo.GetDrives
                Dim Groesse As String = ""
                Try
                    Groesse = MakeNiceSize(Laufwerk.AvailableFreeSpace)
                Catch ex As Exception
                End Try
                Try
                    objStreamWriter.WriteLine("<li><a href=" & q & "#@" & q & " onClick=" & q & "GoDir('" & Laufwerk.Name & "')" & q & "><img src=" & q & "file:///c:/temp/hdd.gif" & q & "><strong>" & Laufwerk.Name & "</strong> " & Groesse & " <span>Frei</span></a></li>")
                Catch ex As Exception
                    ' A simpler link is written if the full line cannot be built.
                    objStreamWriter.WriteLine("<li><a href=" & q & "#@" & q & " onClick=" & q & "GoDir('" & Laufwerk.Name & "')" & q & ">" & Laufwerk.Name & "</a></li>")
                End Try
            Next
            objStreamWriter.WriteLine("</ul>")
            objStreamWriter.WriteLine("</div>")
        End If

        objStreamWriter.WriteLine("</BODY>")
        objStreamWriter.WriteLine("</HTML>")

        'Close the stream
        objStreamWriter.Close()

        'Release resources
        objStreamWriter.Dispose()

        ' Opens the page with the quoted file path and does not wait. Main returns as soon as the
        ' window has started.
        If File.Exists(sFileName) Then
            Dim myProcess As New Process()
            myProcess.StartInfo.UseShellExecute = True
            myProcess.StartInfo.RedirectStandardOutput = False
            myProcess.StartInfo.FileName = "C:\Windows\System32\mshta.exe"
            myProcess.StartInfo.Arguments = q & sFileName & q
            myProcess.Start()
        End If

    End Sub
    ' Searches the folder and all below it, leaving out each folder that cannot be read instead
    ' of ending the whole search there.
    Private Sub FindAll(ByVal di As DirectoryInfo, ByVal sPattern As String, ByVal FoundDirs As List(Of DirectoryInfo), ByVal FoundFiles As List(Of FileInfo))
        ' At each level the pattern filters both the subfolders and the files that are reported.
        ' The recursion itself goes into every subfolder without the filter, so matches are found
        ' even under folders whose names do not match. Results are in depth-first order: a
        ' folder's own matches come before its descendants'. If GetFiles throws after the first
        ' AddRange, the folders already added stay in the list. Exceptions other than
        ' UnauthorizedAccessException propagate to the Try block in GoDir.
        Try
            FoundDirs.AddRange(di.GetDirectories(sPattern))
            FoundFiles.AddRange(di.GetFiles(sPattern))
            For Each dir As DirectoryInfo In di.GetDirectories()
                FindAll(dir, sPattern, FoundDirs, FoundFiles)
            Next
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub
    ''' <summary>
    ''' Only the third line of the playlist is used; the first two are skipped. With fewer than
    ''' three lines, ReadLine returns Nothing, and the If turns it into "".
    ''' </summary>
    Private Sub GetM3uTag(ByVal sFileName As String)
        Dim objFileStream As New FileStream(sFileName, FileMode.Open, FileAccess.Read)
        Dim objStreamReader As New StreamReader(objFileStream)
        Dim sM3uContent As String = ""
        objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
        objStreamReader.ReadLine()
        objStreamReader.ReadLine()
        sM3uContent = If(objStreamReader.ReadLine, "")
        objStreamReader.Close()
        song = sM3uContent
        album = "&nbsp;"
        artist = "&nbsp;"
        ' An entry starting with "\MP3\" gets "D:" in front of it, for Explore. The first folder
        ' name after "\MP3\" becomes the artist if it starts with "__". For example,
        ' "\MP3\__Band\Album\t.mp3" gives "__Band", so the artist is "Band".
        If sM3uContent.StartsWith("\MP3\") Then
            song = "D:" & song
            sM3uContent = sM3uContent.Substring(5)
            sM3uContent = sM3uContent.Substring(0, If(sM3uContent.IndexOf("\") >= 0, sM3uContent.IndexOf("\"), sM3uContent.Length))
            If sM3uContent.StartsWith("__") Then
                artist = WebUtility.HtmlEncode(sM3uContent.Substring(2))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads an ID3v1 tag, which takes up the last 128 bytes of the file and begins with "TAG". The
    ''' artist is at offset 33 and the album at offset 63, each 30 characters. The title is not
    ''' read.
    ''' </summary>
    Private Sub GetId3Tag(ByVal sFileName As String)
        Dim sTag As String = ""
        Dim fs As New FileStream(sFileName, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(fs)
        Dim fi As New FileInfo(sFileName)
        Dim nTagStartPos As Integer

        ' For example, in a 5,000,000-byte file the tag starts at byte 4,999,872 and the artist at
        ' byte 4,999,905. A file shorter than 128 bytes is never positioned, so sTag stays "" and
        ' the defaults apply.
        nTagStartPos = fi.Length - 128
        If nTagStartPos >= 0 Then
            fs.Position = nTagStartPos
            sTag = New String(br.ReadChars(3))
        End If

        If sTag.ToUpper = "TAG" Then
            fs.Position = nTagStartPos + 33
            artist = WebUtility.HtmlEncode(New String(br.ReadChars(30)))
            fs.Position = nTagStartPos + 63
            album = WebUtility.HtmlEncode(New String(br.ReadChars(30)))
            If artist = "" Then
                artist = "&nbsp;"
            End If
            If album = "" Then
                album = "&nbsp;"
            End If
        Else
            album = "&nbsp;"
            artist = "&nbsp;"
        End If
        br.Close()
        fs.Close()
        ' song is set to the MP3's own path whether or not a tag was found, so Explore selects the
        ' file itself.
        song = sFileName
    End Sub
    ''' <summary>
    ''' Starts the player at its fixed install path with the quoted file path as the only argument.
    ''' If the file does not exist, nothing happens.
    ''' </summary>
    Private Sub PlayMp3(ByVal sFileName As String)
        If File.Exists(sFileName) Then
            Dim myProcess As New Process()
            myProcess.StartInfo.UseShellExecute = True
            myProcess.StartInfo.RedirectStandardOutput = False
            myProcess.StartInfo.FileName = "C:\Program Files (x86)\VideoLAN\VLC\vlc.exe"
            myProcess.StartInfo.Arguments = Chr(34) & sFileName & Chr(34)
            myProcess.Start()
        End If
    End Sub

    ''' <summary>
    ''' Does the same as PlayMp3; Main sends video extensions here.
    ''' </summary>
    Private Sub PlayAvi(ByVal sFileName As String)
        If File.Exists(sFileName) Then
            'Start the Process with at least the name of the process.
            'Can also be the filename, but the path has to be known
            Dim myProcess As New Process()
            myProcess.StartInfo.UseShellExecute = True
            myProcess.StartInfo.RedirectStandardOutput = False
            myProcess.StartInfo.FileName = "C:\Program Files (x86)\VideoLAN\VLC\vlc.exe"
            myProcess.StartInfo.Arguments = Chr(34) & sFileName & Chr(34)
            myProcess.Start()
        End If
    End Sub

    ''' <summary>
    ''' In "auto" mode the size is divided by 1024 until it is below 1024, and the number of
    ''' divisions picks the unit. For example, 5,368,709,120 bytes divided three times gives 5,
    ''' shown as "05.00 GB". The "00.00" format pads to two integer digits, so 1,536 bytes becomes
    ''' "01.50 KB". A named unit divides until that unit is reached, so "B" means no division. An
    ''' unknown unit returns False, which is why the return type is Object.
    ''' </summary>
    Public Function MakeNiceSize(ByVal size As Double, Optional ByVal mode As String = "auto")
        Dim powers(6) As String
        Dim cnt As Integer = 0

        powers(0) = "B"
        powers(1) = "KB"
        powers(2) = "MB"
        powers(3) = "GB"
        powers(4) = "TB"
        powers(5) = "PB"
        powers(6) = "EB"

        If mode = "auto" Then
            While size >= 1024
                size = size / 1024
                cnt = cnt + 1
            End While

            Return Math.Round(size, 2).ToString("00.00") & " " & powers(cnt)
        ElseIf mode <> "auto" Then
            If powers.Contains(mode) Then
                While powers(cnt) <> mode
                    size = size / 1024
                    cnt = cnt + 1
                End While
            Else
                Return False
            End If

            Return Math.Round(size, 2).ToString("00.00") & " " & powers(cnt)
        End If

        Return False
    End Function

End Module
