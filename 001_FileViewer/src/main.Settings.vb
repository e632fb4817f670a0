' Keeps program settings in the file sMyPath + sMyName + ".ini" and per-folder options in separate
' ini files, and unpacks embedded icons and images to disk. GetValue is the entry point for the
' main ini: on first use it builds a default file, which can involve asking the user for a temp
' folder and a Gimp executable, and then it looks up a key. SetValue rewrites keys in that same
' file and needs it to exist, so GetValue must have run at least once before it.
' WriteFolderOptions replaces the option block of a folder's ini but keeps its "[html]" tail.
' DeleteTempFile reads a number left in a temp file under sTempPath into nScrollTop and removes
' that file.
Imports System.IO
Imports System.Text

Partial Module main

    ''' <summary>
    ''' Takes a one-shot value from a temp file: it reads the number, stores it, and deletes the
    ''' file so the value is used only once.
    ''' </summary>
    Private Sub DeleteTempFile(ByVal sPath As String)
        Dim sTempfile As String
        Dim sTicks As String

        ' The name is built from the module-level sTempPath plus getTempName(sPath), so sTempPath
        ' has to end with a separator for the file to land inside that folder.
        sTempfile = sTempPath + getTempName(sPath) + ".tmp"
        If File.Exists(sTempfile) Then
            sTicks = File.ReadAllText(sTempfile)
            ' IsNumeric accepts decimals and CInt rounds them to even, so "12.6" gives 13 and
            ' "12.5" gives 12; text that is not numeric leaves nScrollTop unchanged.
            If IsNumeric(sTicks) Then nScrollTop = CInt(sTicks)
            ' The file is deleted even when its content was not numeric.
            File.Delete(sTempfile)
        End If
        ' This pause runs on every call, including when no temp file existed.
        Threading.Thread.Sleep(100)

    End Sub

    ''' <summary>
    ''' Sets one key in the main ini by copying the file line by line into a buffer and writing the
    ''' buffer back over the file.
    ''' </summary>
    Private Sub SetValue(ByVal sSetting As String, ByVal sValue As String)
        Dim myFile As String
        Dim line As String
        Dim sb As StringBuilder

        ' Read the file line by line.
        myFile = sMyPath + sMyName + ".ini"
        sb = New StringBuilder
        ' The ini must already exist, or StreamReader throws FileNotFoundException; GetValue is
        ' what creates the file on first use.
        Using fileReader As New StreamReader(myFile)
            Do While Not fileReader.EndOfStream
                line = fileReader.ReadLine()
                If line.Contains("=") Then
                    ' The match ignores case and whitespace is not trimmed, so SetValue("title",
                    ' "Home") changes "Title=Start" but not " Title=Start".
                    If line.ToLower.StartsWith(sSetting.ToLower + "=") Then
                        ' Everything before the first "=" is kept as written, so the key keeps its
                        ' original casing and only the value is replaced.
                        line = line.Substring(0, line.IndexOf("=")) + "=" + sValue
                    End If
                End If
                ' Every matching line is changed, in any section. If the key is absent, the file
                ' is written back unchanged and no line is added.
                sb.AppendLine(line)
            Loop
        End Using
        ' This write happens after the Using block has closed the reader, so the file is no longer
        ' held open; WriteAllText writes UTF-8 without a BOM.
        File.WriteAllText(myFile, sb.ToString)
    End Sub

    ''' <summary>
    ''' Writes each embedded icon and image into sPath under a fixed file name so that pages or
    ''' other code can point to them on disk.
    ''' </summary>
    Private Sub initResources(ByVal sPath As String)
        Dim sFilename As String

        ' Only one trailing backslash is removed, so "C:\res\\" becomes "C:\res\".
        If sPath.EndsWith("\") Then sPath = sPath.Substring(0, sPath.Length - 1)
        ' CreateDirectory also creates any missing parent folders.
        If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)

        ' Icon speichern
        sFilename = ""
        sFilename = sPath + "\" + "favicon.ico"
        ' Files that already exist are never overwritten, so a replaced image on disk survives,
        ' and changed resources do not reach older installs.
        If Not File.Exists(sFilename) Then
            ' OpenOrCreate creates the file here, because the check above found that it does not
            ' exist.
            Using fs As FileStream = New FileStream(sFilename, FileMode.OpenOrCreate)
                My.Resources.favicon.Save(fs)
            End Using
        End If

        sFilename = sPath + "\" + "help.ico"
        If Not File.Exists(sFilename) Then
            Using fs As FileStream = New FileStream(sFilename, FileMode.OpenOrCreate)
                My.Resources.help.Save(fs)
            End Using
        End If


        ' Bild speichern
        sFilename = Path.Combine(sPath, "nopic.png")
        If Not File.Exists(sFilename) Then
            ' The Using block disposes the Bitmap built from the resource once it has been saved
            ' as PNG.
            Using fx As New Bitmap(My.Resources.nopic)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "drivew.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.drivew)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "driveb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.driveb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "dirw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.dirw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "dirb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.dirb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "upw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.upw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "upb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.upb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "tw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.tw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "tb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.tb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "sw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.sw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "sb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.sb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "vw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.vw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "vb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.vb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "pw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.pw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "pb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.pb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "ew.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.ew)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "eb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.eb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "lw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.lw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "lb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.lb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "nw.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.nw)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "nb.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.nb)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "lnk.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.lnk)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        ' Bild speichern
        sFilename = Path.Combine(sPath, "luft.png")
        If Not File.Exists(sFilename) Then
            Using fx As New Bitmap(My.Resources.luft)
                fx.Save(sFilename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns the value of a key from the main ini, creating the file with default content first
    ''' if it is missing.
    ''' </summary>
    Private Function GetValue(ByVal sSetting As String) As String
        Dim sIniName As String
        Dim sb As StringBuilder
        Dim sProgram As String
        Dim sValue As String
        Dim sLine As String

        sIniName = sMyPath + sMyName + ".ini"
        ' Only runs on first use. After this, the stored content is changed only by SetValue or by
        ' editing the file by hand.
        If Not File.Exists(sIniName) Then
            sb = New StringBuilder
            sb.AppendLine("[options]")
            sb.AppendLine("StandardFolder=")
            sb.AppendLine("CurrentPath=")
            sb.AppendLine("OldPath=")
            sb.AppendLine("LastSearch=")
            sb.AppendLine("Title=Start")

            ' The background defaults to sMyName.jpg in sMyPath when that file exists, and to the
            ' text "no" otherwise.
            If File.Exists(sMyPath + sMyName + ".jpg") Then
                sb.AppendLine("BackGroundImage=" + sMyPath + sMyName + ".jpg")
            Else
                sb.AppendLine("BackGroundImage=no")
            End If
            sb.AppendLine("TextColor=black")
            sb.AppendLine("BackGroundColor=white")

            ' If the user cancels the folder dialog, "" is returned and no file is written, so the
            ' next call shows the prompts again. A folder that is chosen is also kept in the
            ' module-level sTempPath.
            If Not Directory.Exists(sTempPath) Then
                MsgBox("Sie müssen einen Ordner für temporäre Dateien angeben", MsgBoxStyle.Information, "Datei Browser")
                Using folder As New FolderBrowserDialog
                    If folder.ShowDialog() = DialogResult.OK Then
                        sTempPath = folder.SelectedPath
                    Else
                        Return ""
                    End If
                End Using
            End If
            sb.AppendLine("Temp=" + sTempPath)

            ' The result of ShowDialog is not checked. If the user cancels, FileName stays "" and
            ' "Gimp=" is written with an empty value.
            If File.Exists("C:\Program Files\GIMP 2\bin\gimp-2.8.exe") Then
                sb.AppendLine("Gimp=C:\Program Files\GIMP 2\bin\gimp-2.8.exe")
            Else
                sProgram = ""
                Using openFileDialog1 As New OpenFileDialog
                    openFileDialog1.Title = "Programmpfad zu Gimp angeben"
                    openFileDialog1.ShowDialog()
                    sProgram = openFileDialog1.FileName
                End Using
                sb.AppendLine("Gimp=" + sProgram)
            End If

            sb.AppendLine("")
            sb.AppendLine("[root]")
            sb.AppendLine("RootBackGroundImage=no")
            sb.AppendLine("RootBackGroundColor=red")
            sb.AppendLine("RootTextColor=black")

            'reserve 10 Lines
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("")

            ' Everything after this marker is HTML markup with attribute values wrapped in g.
            ' Because lookups scan every line, lines here that contain "=" are searched as well.
            sb.AppendLine("[html]")
            sb.AppendLine("")

            Dim sTabs As String
            sTabs = "    "

            ' komplexe Tabelle erzeugen
            sb.AppendLine("<hr />")
            sb.AppendLine("<table width=" + g + "100%" + g + " align=" + g + "center" + g + ">")
            sb.AppendLine(sTabs + "<tr>")
            sb.AppendLine(sTabs + sTabs + "<td width=" + g + "33%" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<h1>Musik</h1>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td width=" + g + "33%" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<h1>Filme</h1>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td width=" + g + "33%" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<h1>Videos</h1>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + "</tr>")

            sb.AppendLine(sTabs + "<tr>")
            sb.AppendLine(sTabs + sTabs + "<td valign=" + g + "top" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<a href=" + g + "#" + g + ">...</a>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td valign=" + g + "top" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<a href=" + g + "#" + g + ">...</a>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td valign=" + g + "top" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<a href=" + g + "#" + g + ">...</a>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + "</tr>")
            sb.AppendLine("</table>")
            sb.AppendLine("")

            ' komplexe Tabelle erzeugen
            sb.AppendLine("<table width=" + g + "100%" + g + " align=" + g + "center" + g + ">")
            sb.AppendLine(sTabs + "<tr>")
            sb.AppendLine(sTabs + sTabs + "<td width=" + g + "33%" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<h1>Bilder</h1>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td width=" + g + "33%" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<h1>&nbsp;</h1>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td width=" + g + "33%" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<h1>&nbsp;</h1>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + "</tr>")

            sb.AppendLine(sTabs + "<tr>")
            sb.AppendLine(sTabs + sTabs + "<td valign=" + g + "top" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "<a href=" + g + "#" + g + ">...</a>")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td valign=" + g + "top" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "&nbsp;")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + sTabs + "<td valign=" + g + "top" + g + ">")
            sb.AppendLine(sTabs + sTabs + sTabs + "&nbsp;")
            sb.AppendLine(sTabs + sTabs + "</td>")
            sb.AppendLine(sTabs + "</tr>")
            sb.AppendLine("</table>")
            sb.AppendLine("")

            sb.AppendLine("<h1>Anderes</h1>")
            sb.AppendLine("<a href=" + g + "#" + g + ">...</a>")

            ' The file is written as UTF-8 without a BOM, and it is read back below with UTF-8.
            File.WriteAllText(sIniName, sb.ToString)

        End If

        sValue = ""
        Using fileReader As New StreamReader(sIniName, System.Text.Encoding.UTF8)
            While Not fileReader.EndOfStream
                sLine = fileReader.ReadLine()
                If sLine.Contains("=") Then
                    ' The first matching line in the whole file wins, whatever section it is in,
                    ' and the key comparison ignores case.
                    If sLine.ToLower.StartsWith(sSetting.ToLower + "=") Then
                        ' The value is everything after the first "=", so "Temp=C:\t=x" returns
                        ' "C:\t=x".
                        sValue = sLine.Substring(sLine.IndexOf("=") + 1, sLine.Length - sLine.IndexOf("=") - 1)
                        Exit While
                    End If
                End If
            End While
        End Using
        ' A key that is missing and a key with an empty value both return "".
        Return sValue
    End Function

    ''' <summary>
    ''' Reads a folder's ini file and collects every line except comments, the [options] header, and
    ''' lines that start with picture, title or text.
    ''' </summary>
    Private Sub UpdateFolderOptions(ByVal sFileName As String, ByVal sTitle As String)
        Dim sb As StringBuilder
        Dim bAdd As Boolean
        Dim sLine As String
        Dim sFolder As String
        Dim alNames As ArrayList
        Dim oStream As IO.StreamReader
        Dim sItem As String

        sb = New StringBuilder
        bAdd = False

        sLine = ""
        ' Takes the text after the last "\" or "/", so "C:\a\b.ini" gives "b.ini". With no
        ' separator, LastIndexOfAny returns -1 and the whole string is kept.
        sFolder = sFileName.Substring(sFileName.LastIndexOfAny({"\"c, "/"c}) + 1, _
                                      sFileName.Length - sFileName.LastIndexOfAny({"\"c, "/"c}) - 1)

        bAdd = True
        ' When the file does not exist, the method ends without doing anything.
        If File.Exists(sFileName) Then
            oStream = New IO.StreamReader(sFileName)
            sItem = ""
            alNames = New ArrayList
            ' Reads until ReadLine returns Nothing, so empty lines are collected too and only end
            ' of file stops the loop.
            Do
                sItem = oStream.ReadLine()
                If Not (sItem Is Nothing) Then
                    alNames.Add(sItem)
                End If
            Loop While Not (sItem Is Nothing)

            ' The reader is closed before the lines are processed.
            oStream.Close()

            If alNames.Count > 0 Then
                For Each sItem In alNames
                    ' Select Case True runs the first case whose test is true. The empty cases
                    ' drop the line, and only Case Else keeps it.
                    Select Case True
                        Case sItem.ToLower.StartsWith("<!--")
                        ' A header written as "[options - C:\x]" does not start with "[options]",
                        ' so it is kept.
                        Case sItem.ToLower.StartsWith("[options]")
                        Case sItem.ToLower.StartsWith("picture")
                        Case sItem.ToLower.StartsWith("title")
                        ' The prefix "text" also catches "TextColor=..." and any other line that
                        ' begins with "text", in any casing.
                        Case sItem.ToLower.StartsWith("text")
                        Case sItem = ""
                        Case Else
                            sb.AppendLine(sItem)
                    End Select
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rewrites a folder's options ini with the given values, while keeping the text from an
    ''' existing "[html]" marker onward.
    ''' </summary>
    Private Sub WriteFolderOptions(ByVal sPath As String, ByVal sTitle As String, _
                                   ByVal sImage As String, ByVal sBackGroundColor As String, _
                                   ByVal sTextColor As String, ByVal sPlay As String, _
                                   ByVal sPlayRandom As String, ByVal sHideDirUp As String, _
                                   ByVal sIndexDir As String, ByVal sIndexFile As String, _
                                   ByVal sShowImages As String, ByVal sProtected As String, _
                                   ByVal sCloseWindow As String)
        Dim sRest As String
        Dim sIniFile As String

        sIniFile = sPath
        ' A path that ends in ".ini" is used as the file itself. A folder path ending in "\" makes
        ' the method return without writing anything. Any other path gets "\options.ini" appended.
        If Not sPath.EndsWith(".ini") Then
            If sPath.EndsWith("\") Then
                Return
            End If
            sIniFile = sPath + "\options.ini"
        End If
        ' When there is no existing file, the tail written below is just the bare "[html]" marker.
        sRest = "[html]"
        'create Options-File
        If File.Exists(sIniFile) Then
            ' The old content is read before the StreamWriter opens with append False, because
            ' opening it empties the file.
            sRest = File.ReadAllText(sIniFile)
            If sRest.Contains("[html]") Then
                ' Keeps the text from the first "[html]" to the end, so "Title=x\r\n[html]\r\n<p>"
                ' keeps "[html]\r\n<p>". Without the marker, the whole old text is kept.
                sRest = sRest.Substring(sRest.IndexOf("[html]"), sRest.Length - sRest.IndexOf("[html]"))
            End If
        End If
        ' The file is overwritten, and Encoding.UTF8 makes StreamWriter begin it with a BOM.
        Using oStream As StreamWriter = New StreamWriter(sIniFile, False, Encoding.UTF8)
            ' Double backslashes in the header are collapsed, so "C:\\Music" is written as
            ' "[options - C:\Music]". When an ini path was passed in, the header names that file.
            oStream.WriteLine("[options - " + sPath.Replace("\\", "\") + "]")
            oStream.WriteLine("Title=" + sTitle)
            oStream.WriteLine("TextColor=" + sTextColor)
            oStream.WriteLine("BackGroundColor=" + sBackGroundColor)
            oStream.WriteLine("BackGroundImage=" + sImage)

            oStream.WriteLine("Play=" + sPlay)
            oStream.WriteLine("PlayRandom=" + sPlayRandom)
            oStream.WriteLine("ShowImages=" + sShowImages)
            oStream.WriteLine("HideDirUp=" + sHideDirUp)

            oStream.WriteLine("IndexDir=" + sIndexDir)
            oStream.WriteLine("IndexFile=" + sIndexFile)
            oStream.WriteLine("Protected=" + sProtected)
            oStream.WriteLine("CloseWindow=" + sCloseWindow)
            oStream.WriteLine("")
            ' The kept tail is written last, so the [html] section stays at the end of the file.
            oStream.WriteLine(sRest)
        End Using
    End Sub

End Module
