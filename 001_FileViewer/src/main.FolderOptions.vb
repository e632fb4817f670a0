Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms

Partial Module main

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Gives "yes" or "no", the words GetBool reads back as True and False.
    ''' </summary>
    Private Function GetStringBool(ByVal bValue As Boolean) As String

        If bValue = True Then
            Return "yes"
        Else
            Return "no"
        End If

    End Function

    ''' <summary>
    ''' Only the listed words count as True, compared in lower case. So "YES" or "Ja" is True, and
    ''' "", "0" or any other text is False.
    ''' </summary>
    Private Function GetBool(ByVal sValue As String) As Boolean

        Select Case sValue.ToLower
            Case "1", "yes", "ja", "true", "si"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Finds the settings file for sPath. A path that is a file is used as is. A folder ending in
    ''' "\" maps into sMyPath, so "C:\" becomes lower "c:\", loses ":\" and gives sMyPath &amp;
    ''' "c.ini". Any other folder uses its own options.ini. A path that is neither gives no file, so
    ''' the defaults branch runs.
    ''' </summary>
    Private Sub GetFolderInfo(ByVal sPath As String)

        Dim sFolderFileInfo As String = ""
        If File.Exists(sPath) = True Then
            sFolderFileInfo = sPath
        Else
            If Directory.Exists(sPath) = True Then
                If sPath.EndsWith("\") = True Then
                    sFolderFileInfo = sMyPath & sPath.ToLower.Replace(":\", "") & ".ini"
                Else
                    sFolderFileInfo = sPath & "\options.ini"
                End If
            End If
        End If
        ' Turns an options.ini path back into its folder, which serves as the base for a relative
        ' background image name.
        If sPath.Contains("\options.ini") = True Then sPath = sPath.Replace("\options.ini", "")

        If File.Exists(sFolderFileInfo) = True Then
            ' Reads every line before parsing so the reader is closed before any GetValue call.
            Dim oStreamReader As New IO.StreamReader(sFolderFileInfo)
            Dim sTemp As String = ""
            Dim aArray As New ArrayList

            Do
                sTemp = oStreamReader.ReadLine
                If Not sTemp Is Nothing Then
                    aArray.Add(sTemp)
                End If
            Loop Until sTemp Is Nothing
            oStreamReader.Close()

            If aArray.Count > 0 Then
                ' Only the first title line is taken; for every other key the last matching line
                ' wins. Keys absent from the file leave their field as it was.
                Dim bFirstTime As Boolean = True

                For Each sLine As String In aArray
                    sTemp = sLine
                    ' Lines without "=" are skipped.
                    If sTemp.Contains("=") = True Then
                        ' Splits at the first "=", so values may hold "=": "title=a=b" gives key
                        ' "title" and value "a=b".
                        Dim sStringBefore As String = sTemp.Substring(0, sTemp.IndexOf("="))
                        Dim sStringAfter As String = sTemp.Substring(sTemp.IndexOf("=") + 1, sTemp.Length - sTemp.IndexOf("=") - 1)

                        ' Keys match in any case, and unknown keys are ignored.
                        Select Case sStringBefore.ToLower
                            Case "protected"
                                bFolderProtected = GetBool(sStringAfter)
                            Case "indexdir"
                                bFolderIndexDir = GetBool(sStringAfter)
                            Case "indexfile"
                                bFolderIndexFile = GetBool(sStringAfter)
                            Case "closewindow"
                                bCloseWindow = GetBool(sStringAfter)
                            Case "play"
                                bFolderPlay = GetBool(sStringAfter)
                            Case "playrandom"
                                bFolderPlayRandom = GetBool(sStringAfter)
                            Case "hidedirup"
                                bFolderHideDirUp = GetBool(sStringAfter)
                            Case "showimages"
                                bFolderShowImages = GetBool(sStringAfter)
                            Case "title"

                                If bFirstTime = True Then
                                    sFolderTitle = sStringAfter
                                    bFirstTime = False
                                End If
                            Case "backgroundimage"
                                ' A value starting with "default" takes the global BackGroundImage
                                ' when that file exists, and "no" otherwise.
                                If sStringAfter.ToLower.StartsWith("default") = True Then
                                    If File.Exists(GetValue("BackGroundImage")) = True Then
                                        sFolderBackgroundImage = GetValue("BackGroundImage")
                                    Else
                                        sFolderBackgroundImage = "no"
                                    End If
                                Else
                                    ' An existing path is used as given. Otherwise the name is
                                    ' tried relative to the folder, and "no" is used when neither
                                    ' exists.
                                    If File.Exists(sStringAfter) = True Then
                                        sFolderBackgroundImage = sStringAfter
                                    Else
                                        Dim sCompletePath As String = sPath & "\" & sStringAfter
                                        If File.Exists(sCompletePath) = True Then
                                            sFolderBackgroundImage = sCompletePath
                                        Else
                                            sFolderBackgroundImage = "no"
                                        End If
                                    End If
                                End If
                            Case "backgroundcolor"
                                ' "default…" or an empty value gives black here, while a folder
                                ' with no settings file gets white.
                                If sStringAfter.ToLower.StartsWith("default") = True Then
                                    sFolderBackGroundColor = "black"
                                Else
                                    If sStringAfter.Length > 0 Then
                                        sFolderBackGroundColor = sStringAfter
                                    Else
                                        sFolderBackGroundColor = "black"
                                    End If
                                End If
                            Case "textcolor"
                                ' "default…" or an empty value gives white text, while a folder
                                ' with no settings file gets black.
                                If sStringAfter.ToLower.StartsWith("default") = True Then
                                    sFolderTextColor = "white"
                                Else
                                    If sStringAfter.Length > 0 Then
                                        sFolderTextColor = sStringAfter
                                    Else
                                        sFolderTextColor = "white"
                                    End If
                                End If
                            Case ""
                        End Select

                    End If

                Next
            End If
        Else
            ' With no settings file, every folder field gets its start value, so nothing of a
            ' folder read before is written into this one.
            bFolderPlay = False
            ' These start values apply only when the settings file does not exist.
            bFolderHideDirUp = False
            sFolderTitle = ""
            sFolderBackgroundImage = "no"
            sFolderTextColor = "black"
            sFolderBackGroundColor = "white"
            bFolderIndexDir = False
            bFolderIndexFile = False
            bFolderShowImages = True
            bFolderPlayRandom = False
            bFolderProtected = False
            bCloseWindow = True

        End If

    End Sub

    ''' <summary>
    ''' Returns the text after the first "=" of the last line that starts with "URL", or "" if no
    ''' line does.
    ''' </summary>
    Private Function GetUrlFile(ByVal sFileName As String) As String

        Dim sUrlTarget As String = ""

        Dim oStreamReader As New IO.StreamReader(sFileName)
        Dim sTemp As String = ""
        Dim aArray As New ArrayList

        Do
            sTemp = oStreamReader.ReadLine
            If Not sTemp Is Nothing Then
                aArray.Add(sTemp)
            End If
        Loop Until sTemp Is Nothing

        oStreamReader.Close()

        If aArray.Count > 0 Then

            For Each sLine In aArray

                sTemp = sLine
                ' A line starting with "URL" in any case. The last such line wins, and no match
                ' returns "".
                If sTemp.ToUpper.StartsWith("URL") Then
                    If sTemp.IndexOf("=") >= 0 Then
                        sUrlTarget = sTemp.Substring(sTemp.IndexOf("=") + 1, sTemp.Length - sTemp.IndexOf("=") - 1)
                    Else
                        ' With no "=", the first four characters are dropped: "URL" plus one
                        ' separator, so "URL x" gives "x".
                        sUrlTarget = sTemp.Substring(4, sTemp.Length - 4)
                    End If
                End If

            Next

        End If

        Return sUrlTarget

    End Function

    ''' <summary>
    ''' Reads as many characters as the file has bytes, decoded with BinaryReader's default UTF-8
    ''' encoding, and returns them as one string.
    ''' </summary>
    Private Function GetBinaryFile(ByVal sFileName As String) As String
        Dim oFileStream As New FileStream(sFileName, FileMode.Open, FileAccess.Read)
        Dim oBinaryReader As New BinaryReader(oFileStream)
        Dim oFileInfo As New FileInfo(sFileName)
        oFileStream.Position = 0
        Dim sResult As String = New String(oBinaryReader.ReadChars(oFileInfo.Length))
        oBinaryReader.Close()
        oFileStream.Close()
        Return sResult
    End Function


    ''' <summary>
    ''' Returns the raw 30-character artist field of an ID3v1 tag, untrimmed, or "" when the tag is
    ''' missing.
    ''' </summary>
    Private Function GetID3Artist(ByVal sFileName As String) As String

        Dim sResult As String = ""

        Dim sComment As String = ""
        Dim oFileStream As New FileStream(sFileName, FileMode.Open, FileAccess.Read)
        Dim oBinaryReader As New BinaryReader(oFileStream)
        Dim oFileInfo As New FileInfo(sFileName)

        ' ID3v1 tags sit in the last 128 bytes. A file shorter than that has no tag.
        Dim iStart As Integer = oFileInfo.Length - 128
        If iStart >= 0 Then
            oFileStream.Position = iStart
            sComment = New String(oBinaryReader.ReadChars(3))
        End If

        ' ToUpper lets a lowercase "tag" marker match as well.
        If sComment.ToUpper = "TAG" Then
            ' The artist field follows the 3-byte marker and the 30-byte title. For a 1000-byte
            ' file, iStart is 872 and the artist is read from byte 905.
            oFileStream.Position = iStart + 33
            sResult = New String(oBinaryReader.ReadChars(30))
        End If

        oBinaryReader.Close()
        oFileStream.Close()
        oFileStream.Dispose()
        Return sResult
    End Function

    ''' <summary>
    ''' Sets the shared sArtist, sAlbum and sSong fields for one song; the caller reads them
    ''' afterwards.
    ''' </summary>
    Private Sub GetId3Tag(ByVal sFileName As String)
        Dim sComment As String = ""
        Dim oFileStream As New FileStream(sFileName, FileMode.Open, FileAccess.Read)
        Dim oBinaryReader As New BinaryReader(oFileStream)
        Dim oFileInfo As New FileInfo(sFileName)

        Dim iStart As Integer = oFileInfo.Length - 128
        If iStart >= 0 Then
            oFileStream.Position = iStart
            sComment = New String(oBinaryReader.ReadChars(3))
        End If

        If sComment.ToUpper = "TAG" Then
            ' Artist is at offset 33 and album at 63, 30 bytes each. Padding nulls and spaces are
            ' trimmed.
            oFileStream.Position = iStart + 33
            sArtist = New String(oBinaryReader.ReadChars(30)).Trim(ControlChars.NullChar, " "c)
            oFileStream.Position = iStart + 63
            sAlbum = New String(oBinaryReader.ReadChars(30)).Trim(ControlChars.NullChar, " "c)
            ' A tag present but blank gives "&nbsp;" as well, the same as an untagged file.
            If sArtist = "" Then sArtist = "&nbsp;"
            If sAlbum = "" Then sAlbum = "&nbsp;"

        Else
            ' "&nbsp;" keeps an untagged song's cells from being empty in the page.
            sAlbum = "&nbsp;"
            sArtist = "&nbsp;"
        End If
        oBinaryReader.Close()
        oFileStream.Close()

        ' sSong is set whether or not a tag was found.
        sSong = sFileName

    End Sub

    ''' <summary>
    ''' Does nothing for a missing file. The flags ask the player to add the file to the playlist of
    ''' a single running instance rather than open a new window.
    ''' </summary>
    Private Sub AddPlayListMp3(ByVal sFileName As String)

        If File.Exists(sFileName) = True Then
            Dim oProcess As New Process
            oProcess.StartInfo.UseShellExecute = True
            oProcess.StartInfo.RedirectStandardOutput = False
            oProcess.StartInfo.FileName = sVlcPlayer
            ' Chr(34) quotes the name so a path with spaces stays one argument.
            oProcess.StartInfo.Arguments = "--one-instance --playlist-enqueue " & Chr(34) & sFileName & Chr(34)
            oProcess.Start()
        End If

    End Sub


    Private Function booleanToString(ByVal bValue As Boolean) As String
        If bValue = True Then
            Return "yes"
        Else
            Return "no"
        End If
    End Function


    ''' <summary>
    ''' Picks the root text color and keeps it readable. White text on a white background moves the
    ''' background to "#333333", and black on black moves the background to white.
    ''' </summary>
    Private Sub DoRootTextColor()

        Dim sTextColor As String = ""

        Using MyDialog As New ColorDialog

            If MyDialog.ShowDialog() = DialogResult.OK Then
                ' ToHtml gives a color name such as "White" for named colors and "#RRGGBB" for
                ' others, so only the name form matches the "white"/"black" checks below.
                sTextColor = ColorTranslator.ToHtml(MyDialog.Color)
                SetValue("RootTextColor", sTextColor)
                If sTextColor.ToLower = "white" Then
                    If GetValue("RootBackGroundColor").ToLower = "white" Then
                        SetValue("RootBackGroundColor", "#333333")
                    End If
                Else
                    If sTextColor.ToLower = "black" Then
                        If GetValue("RootBackGroundColor").ToLower = "black" Then
                            SetValue("RootBackGroundColor", "white")
                        End If
                    End If

                End If

            End If

        End Using
        ' The root view is refreshed even if the dialog was cancelled.
        RefreshFolder("ROOT")
    End Sub

    ''' <summary>
    ''' Setting a root color turns off the root image, so the color is what shows.
    ''' </summary>
    Private Sub DoRootColor()

        Dim sRootBackGroundColor As String = ""

        Using MyDialog As New ColorDialog
            If MyDialog.ShowDialog() = DialogResult.OK Then
                sRootBackGroundColor = ColorTranslator.ToHtml(MyDialog.Color)

                SetValue("RootBackGroundImage", "no")
                SetValue("RootBackGroundColor", sRootBackGroundColor)

                ' Contrast rules: white text on white becomes black, black text on black becomes
                ' white, and any other exact match of text and background makes the text white.
                If (sRootBackGroundColor.ToLower = "white") Then
                    If GetValue("RootTextColor").ToLower = "white" Then
                        SetValue("RootTextColor", "black")
                    End If
                Else
                    If sRootBackGroundColor.ToLower = "black" Then

                        If GetValue("RootTextColor").ToLower = "black" Then
                            SetValue("RootTextColor", "white")
                        End If
                    Else
                        If sRootBackGroundColor.ToLower = GetValue("RootTextColor").ToLower Then
                            SetValue("RootTextColor", "white")
                        End If
                    End If

                End If
            End If
        End Using

        RefreshFolder("ROOT")

    End Sub

    ''' <summary>
    ''' GetFolderInfo runs first so the rewrite below keeps the folder's other settings; only the
    ''' text color changes.
    ''' </summary>
    Private Sub DoFolderTextColor(ByVal sPath As String)

        GetFolderInfo(sPath)

        Using MyDialog As New ColorDialog

            If MyDialog.ShowDialog() = DialogResult.OK Then
                sFolderTextColor = ColorTranslator.ToHtml(MyDialog.Color)

                Dim IndexDir As String = booleanToString(bFolderIndexDir)
                Dim IndexFile As String = booleanToString(bFolderIndexFile)
                Dim Play As String = booleanToString(bFolderPlay)
                Dim PlayRandom As String = booleanToString(bFolderPlayRandom)
                Dim HideDirUp As String = booleanToString(bFolderHideDirUp)
                Dim ShowImages As String = booleanToString(bFolderShowImages)
                Dim FolderProtected As String = booleanToString(bFolderProtected)
                Dim CloseWindow As String = booleanToString(bCloseWindow)

                ' sPath plus a separator equal to sMyPath means the program's own folder ("D:\app"
                ' with sMyPath "D:\app\"). Its color goes to the global TextColor setting instead
                ' of a folder file.
                If sPath & Path.DirectorySeparatorChar = sMyPath Then
                    SetValue("TextColor", sFolderTextColor)
                    RefreshFolder("Start")
                Else
                    ' A drive root writes its ini inside sMyPath, as GetFolderInfo reads it. Other
                    ' folders pass the folder path itself and refresh with its options.ini path.
                    If sPath.EndsWith("\") = True Then
                        WriteFolderOptions(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini", sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, FolderProtected, CloseWindow)
                        RefreshFolder(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini")
                    Else
                        WriteFolderOptions(sPath, sFolderTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, FolderProtected, CloseWindow)
                        RefreshFolder(sPath & "\options.ini")
                    End If

                End If
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Expects "folder?title": "C:\music?My &lt;Songs&gt;" gives folder "C:\music" and title "My
    ''' &amp;lt;Songs&amp;gt;". Without "?" the title is empty.
    ''' </summary>
    Private Sub DoFolderTitle(ByVal sPath As String)
        Dim sFolderNewTitle As String = ""
        If sPath.Contains("?") = True Then
            sFolderNewTitle = sPath.Substring(sPath.IndexOf("?") + 1, sPath.Length - sPath.IndexOf("?") - 1)
            sPath = sPath.Substring(0, sPath.IndexOf("?"))
        End If
        ' Angle brackets are escaped so a title cannot form tags in the page.
        sFolderNewTitle = sFolderNewTitle.Replace(">", "&gt;")
        sFolderNewTitle = sFolderNewTitle.Replace("<", "&lt;")

        If sPath & Path.DirectorySeparatorChar = sMyPath Then
            SetValue("Title", sFolderNewTitle)
            RefreshFolder("Start")
        Else
            ' Only non-root folders load their current settings, so the rewrite keeps everything
            ' but the title.
            GetFolderInfo(sPath)
            Dim IndexDir As String = booleanToString(bFolderIndexDir)
            Dim IndexFile As String = booleanToString(bFolderIndexFile)
            Dim Play As String = booleanToString(bFolderPlay)
            Dim PlayRandom As String = booleanToString(bFolderPlayRandom)
            Dim HideDirUp As String = booleanToString(bFolderHideDirUp)
            Dim ShowImages As String = booleanToString(bFolderShowImages)
            Dim FolderProtected As String = booleanToString(bFolderProtected)
            Dim CloseWindow As String = booleanToString(bCloseWindow)
            If sPath.EndsWith("\") = True Then
                WriteFolderOptions(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini", sFolderNewTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, FolderProtected, CloseWindow)
            Else
                WriteFolderOptions(sPath, sFolderNewTitle, sFolderBackgroundImage, sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, FolderProtected, CloseWindow)
            End If
            RefreshFolder(sPath)
        End If

    End Sub

    ''' <summary>
    ''' A new folder background color is written with image "no" so the color shows. Text color
    ''' follows the same contrast rules as DoRootColor.
    ''' </summary>
    Private Sub DoFolderColor(ByVal sPath As String)

        GetFolderInfo(sPath)

        Using MyDialog As New ColorDialog
            If MyDialog.ShowDialog() = DialogResult.OK Then
                sFolderBackGroundColor = ColorTranslator.ToHtml(MyDialog.Color)
                If (sFolderBackGroundColor.ToLower = "white") Then
                    If sFolderTextColor.ToLower = "white" Then
                        sFolderTextColor = "black"
                    End If
                Else
                    If sFolderBackGroundColor.ToLower = "black" Then

                        If sFolderTextColor.ToLower = "black" Then
                            sFolderTextColor = "white"
                        End If
                    Else
                        If sFolderBackGroundColor.ToLower = sFolderTextColor.ToLower Then
                            sFolderTextColor = "white"
                        End If
                    End If

                End If

                Dim IndexDir As String = booleanToString(bFolderIndexDir)
                Dim IndexFile As String = booleanToString(bFolderIndexFile)
                Dim Play As String = booleanToString(bFolderPlay)
                Dim PlayRandom As String = booleanToString(bFolderPlayRandom)
                Dim HideDirUp As String = booleanToString(bFolderHideDirUp)
                Dim ShowImages As String = booleanToString(bFolderShowImages)
                Dim FolderProtected As String = booleanToString(bFolderProtected)
                Dim CloseWindow As String = booleanToString(bCloseWindow)

                ' The program's own folder gets a global setting only, and no refresh happens on
                ' this branch.
                If sPath & Path.DirectorySeparatorChar = sMyPath Then
                    SetValue("BackgroundColor", sFolderBackGroundColor)
                Else
                    If sPath.EndsWith("\") = True Then
                        WriteFolderOptions(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini", sFolderTitle, "no", sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, FolderProtected, CloseWindow)
                        RefreshFolder(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini")
                    Else
                        WriteFolderOptions(sPath, sFolderTitle, "no", sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, FolderProtected, CloseWindow)
                        RefreshFolder(sPath & "\options.ini")
                    End If

                End If
            End If
        End Using
    End Sub

    Private Function getTempName(ByVal sPath As String) As String
        Dim sTempName As String = sPath
        sTempName = sTempName.Replace("*", "@STERN@")
        sTempName = sTempName.Replace("?", "¿")
        sTempName = sTempName.Replace("_", "@uLine@")
        sTempName = sTempName.Replace("\", "_")
        sTempName = sTempName.Replace("/", "_")
        sTempName = sTempName.Replace(":", "_")
        If sTempName = "" Then sTempName = "@ROOT"
        Return sTempName
    End Function

    ''' <summary>
    ''' Opens the file dialog at the current root image when it exists, then stores the chosen file.
    ''' The view is refreshed even on cancel.
    ''' </summary>
    Private Sub DoRootImage()

        Dim sTargetFile As String = GetValue("RootBackGroundImage")
        Using MyDialog As New OpenFileDialog
            If File.Exists(sTargetFile) = True Then
                ' Splits at the last "\" or "/": "C:\pics\sky.jpg" gives folder "C:\pics" and name
                ' "sky.jpg".
                MyDialog.InitialDirectory = sTargetFile.Substring(0, sTargetFile.LastIndexOfAny({"\"c, "/"c}))
                MyDialog.FileName = sTargetFile.Substring(sTargetFile.LastIndexOfAny({"\"c, "/"c}) + 1, sTargetFile.Length - sTargetFile.LastIndexOfAny({"\"c, "/"c}) - 1)
            End If

            MyDialog.Filter = "jpg files (*.jpg)|*.jpg|png files (*.png)|*.png|All files (*.*)|*.*"
            ' FilterIndex is 1-based, so 3 selects "All files".
            MyDialog.FilterIndex = 3
            MyDialog.RestoreDirectory = True

            If MyDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

                SetValue("RootBackgroundImage", MyDialog.FileName)

            End If
        End Using
        RefreshFolder("ROOT")
    End Sub
    ''' <summary>
    ''' Loads the folder's settings first, then prefills the dialog with the current image name when
    ''' that file exists.
    ''' </summary>
    Private Sub DoFolderImage(ByVal sPath As String)

        GetFolderInfo(sPath)

        Using MyDialog As New OpenFileDialog
            If File.Exists(sFolderBackgroundImage) = True Then
                MyDialog.InitialDirectory = sPath
                MyDialog.FileName = sFolderBackgroundImage.Substring(sFolderBackgroundImage.LastIndexOfAny({"\"c, "/"c}) + 1, sFolderBackgroundImage.Length - sFolderBackgroundImage.LastIndexOfAny({"\"c, "/"c}) - 1)
            End If
            ' Cleared after the prefill; on cancel the field stays "" and nothing is written.
            sFolderBackgroundImage = ""
            MyDialog.Filter = "jpg files (*.jpg)|*.jpg|png files (*.png)|*.png|All files (*.*)|*.*"
            MyDialog.FilterIndex = 3
            MyDialog.RestoreDirectory = True

            If MyDialog.ShowDialog() = DialogResult.OK Then
                Dim IndexDir As String = booleanToString(bFolderIndexDir)
                Dim IndexFile As String = booleanToString(bFolderIndexFile)
                Dim Play As String = booleanToString(bFolderPlay)
                Dim PlayRandom As String = booleanToString(bFolderPlayRandom)
                Dim HideDirUp As String = booleanToString(bFolderHideDirUp)
                Dim ShowImages As String = booleanToString(bFolderShowImages)

                ' An image background always resets the colors to white text on black.
                sFolderTextColor = "White"
                sFolderBackGroundColor = "Black"
                If sPath & Path.DirectorySeparatorChar = sMyPath Then
                    SetValue("BackgroundImage", MyDialog.FileName)
                Else
                    If sPath.EndsWith("\") = True Then
                        ' The protected and close-window flags are converted inline; otherwise the
                        ' write matches DoFolderTextColor, with the chosen file as the image.
                        WriteFolderOptions(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini", sFolderTitle, MyDialog.FileName, sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, booleanToString(bFolderProtected), booleanToString(bCloseWindow))
                        RefreshFolder(sMyPath & sPath.ToLower.Replace(":\", "") & ".ini")
                    Else
                        WriteFolderOptions(sPath, sFolderTitle, MyDialog.FileName, sFolderBackGroundColor, sFolderTextColor, Play, PlayRandom, HideDirUp, IndexDir, IndexFile, ShowImages, booleanToString(bFolderProtected), booleanToString(bCloseWindow))
                        RefreshFolder(sPath & "\options.ini")
                    End If

                End If

            End If
        End Using

    End Sub

End Module
