Imports System.IO
Imports Xunit

''' <summary>FileViewer's options pages, titles and switches.</summary>
Public Class FileViewerOptionsTests

    ''' <summary>
    ''' Assert.Contains on these lines matches whole lines, so each check needs an exact
    ''' "Key=value".
    ''' </summary>
    Private Shared Function Options(ByVal sFolder As String) As String()
        Return File.ReadAllLines(Path.Combine(sFolder, "options.ini"))
    End Function

    <Fact>
    Public Sub OptionsPagesAreCreatedAfterYesAndShownForFolderDriveRootAndStart()
        Using s As New Suite
            ' On a folder without options, answering the FileViewer question creates options.ini
            ' with Protected=yes. The page then shows the ChangeIndexDir link.
            Dim p As Process = s.Start("FileViewer.exe", "DOFOLDEROPTIONS " & s.Data)
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))
            Assert.Contains("Protected=yes", Options(s.Data))
            Assert.Contains("onclick=""ChangeIndexDir('" & s.Data & "')""", s.Page())

            Dim sCurrent As String = Path.Combine(s.Data, "Aktuell")
            Directory.CreateDirectory(sCurrent)
            ' GODIR sets the current folder that DOOPTIONS, given no argument, acts on. Options
            ' created this way get Protected=no.
            s.Run("FileViewer.exe", "GODIR " & sCurrent)
            p = s.Start("FileViewer.exe", "DOOPTIONS")
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))
            Assert.Contains("Protected=no", Options(sCurrent))
            Assert.Contains("Überschrift:", s.Page())

            Dim sNew As String = Path.Combine(s.Data, "Neu")
            Directory.CreateDirectory(sNew)
            Dim sMarker As String = s.Marker(sNew)
            ' The new folder's options take the folder name as Title, and the folder's marker is
            ' refreshed.
            p = s.Start("FileViewer.exe", "DONEWFOLDEROPTIONS " & sNew)
            Suite.Answer("Optionen für diesen Ordner")
            Assert.True(p.WaitForExit(30000))
            Assert.Contains("Title=Neu", Options(sNew))
            Assert.Equal("refresh", File.ReadAllText(sMarker))

            ' Going to the options.ini file itself shows a ChangeProtected link for its folder.
            s.Run("FileViewer.exe", "GODIR " & sNew & "\options.ini")
            Assert.Contains("onclick=""ChangeProtected('" & sNew & "')""", s.Page())
            ' The drive, root and start options pages are each recognised by their h3 heading.
            s.Run("FileViewer.exe", "DODRIVEOPTIONS /")
            Assert.Contains("<h3>Laufwerk Optionen</h3>", s.Page())
            s.Run("FileViewer.exe", "DOROOTOPTIONS")
            Assert.Contains("<h3>Root Optionen</h3>", s.Page())
            s.Run("FileViewer.exe", "DOSTARTOPTIONS")
            Assert.Contains("<h3>Start Optionen</h3>", s.Page())
        End Using
    End Sub

    <Fact>
    Public Sub TitlesAreWrittenWithEntitiesAndRefreshed()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "options.ini"), "Title=Alt" & vbCrLf & "TextColor=red" & vbCrLf & "[html]" & vbCrLf)
            Dim sMarker As String = s.Marker(s.Data)
            ' The text after "?" becomes the Title. Its HTML characters are stored as entities,
            ' and the other lines, such as TextColor=red, are kept.
            s.Run("FileViewer.exe", "DOFOLDERTITLE " & s.Data & "?<b>Neu</b>")
            Assert.Contains("Title=&lt;b&gt;Neu&lt;/b&gt;", Options(s.Data))
            Assert.Contains("TextColor=red", Options(s.Data))
            Assert.Equal("refresh", File.ReadAllText(sMarker))

            s.Run("FileViewer.exe", "DOOPTIONSOK " & s.Data & "?Ok Titel")
            Assert.Contains("Title=Ok Titel", Options(s.Data))

            ' Passing s.App as the folder writes the title into the main ini, not into an
            ' options.ini.
            s.Run("FileViewer.exe", "DOFOLDERTITLE " & s.App & "?Mein Start")
            Assert.Contains("Title=Mein Start", File.ReadAllLines(s.Ini))
        End Using
    End Sub

    <Fact>
    Public Sub SwitchesFlipTheirValueAndKeepTheOthers()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "options.ini"), "Title=Ordner" & vbCrLf & "TextColor=red" & vbCrLf & "BackGroundColor=blue" & vbCrLf &
                "Play=yes" & vbCrLf & "IndexFile=yes" & vbCrLf & "ShowImages=yes" & vbCrLf & "Protected=no" & vbCrLf & "PlayRandom=no" & vbCrLf & "[html]" & vbCrLf)
            ' IndexDir and IndexFile exclude each other. There was no IndexDir line before, and
            ' the first switch writes IndexDir=yes with IndexFile=no, while the second switches
            ' both back.
            s.Run("FileViewer.exe", "CHANGEINDEXDIR " & s.Data)
            Assert.Contains("IndexDir=yes", Options(s.Data))
            Assert.Contains("IndexFile=no", Options(s.Data))
            s.Run("FileViewer.exe", "CHANGEINDEXFILE " & s.Data)
            Assert.Contains("IndexDir=no", Options(s.Data))
            Assert.Contains("IndexFile=yes", Options(s.Data))
            s.Run("FileViewer.exe", "CHANGESHOWIMAGES " & s.Data)
            s.Run("FileViewer.exe", "CHANGEPROTECTED " & s.Data)
            ' Each of these three switches turns only its own value over, for example Protected no
            ' becomes yes. The unrelated lines must survive.
            s.Run("FileViewer.exe", "DOPLAYRANDOM " & s.Data)
            Dim aOptions() As String = Options(s.Data)
            For Each sLine As String In {"ShowImages=no", "Protected=yes", "PlayRandom=yes", "Title=Ordner", "TextColor=red", "BackGroundColor=blue", "Play=yes", "IndexFile=yes"}
                Assert.Contains(sLine, aOptions)
            Next

            ' Resetting the image writes BackGroundImage=default and shows the options page.
            s.Run("FileViewer.exe", "DORESETIMAGE " & s.Data)
            Assert.Contains("BackGroundImage=default", Options(s.Data))
            Assert.Contains("<h1>Optionen</h1>", s.Page())
        End Using
    End Sub

    ''' <summary>Runs a command that opens a dialog and answers it.</summary>
    Private Shared Sub RunAnswered(ByVal s As Suite, ByVal sCommand As String, ByVal sDialog As String, ParamArray aKeys() As String)
        Dim p As Process = s.Start("FileViewer.exe", sCommand)
        Suite.Answer(sDialog, aKeys)
        ' The command is passed as the failure message, so a timeout names the step that hung.
        Assert.True(p.WaitForExit(30000), sCommand)
    End Sub

    <Fact>
    Public Sub FolderColoursAndPictureAreWrittenAndKeepTextReadable()
        Using s As New Suite With {.OwnHome = True}
            File.WriteAllText(Path.Combine(s.Data, "options.ini"), "Title=Ordner" & vbCrLf & "TextColor=black" & vbCrLf & "BackGroundColor=white" & vbCrLf & "[html]" & vbCrLf)
            Dim sPicture As String = Path.Combine(s.Home, "bild.jpg")
            File.WriteAllText(sPicture, "x")
            ' Here the marker is made from the options.ini path, not from the folder.
            Dim sMarker As String = s.Marker(s.Data & "\options.ini")
            ' Starting from black text on white, the colour dialog yields a Black background. The
            ' text switches to white so it stays readable, and the image is set to no.
            RunAnswered(s, "DOFOLDERCOLOR " & s.Data, "Color")
            For Each sLine As String In {"BackGroundColor=Black", "TextColor=white", "BackGroundImage=no", "Title=Ordner"}
                Assert.Contains(sLine, Options(s.Data))
            Next
            Assert.Equal("refresh", File.ReadAllText(sMarker))
            RunAnswered(s, "DOFOLDERTEXTCOLOR " & s.Data, "Color")
            Assert.Contains("TextColor=Black", Options(s.Data))
            ' A chosen picture is stored by its full path, with White text on a Black background.
            RunAnswered(s, "DOFOLDERIMAGE " & s.Data, "Open", sPicture)
            For Each sLine As String In {"BackGroundImage=" & sPicture, "TextColor=White", "BackGroundColor=Black"}
                Assert.Contains(sLine, Options(s.Data))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RootAndStartColoursAndPicturesAreWrittenAndKeepTextReadable()
        Using s As New Suite With {.OwnHome = True}
            ' The root and start colour dialogs both write a Black background, white text and no
            ' image into the main ini.
            RunAnswered(s, "DOROOTCOLOR", "Color")
            RunAnswered(s, "DOCOLOR", "Color")
            Dim aIni() As String = File.ReadAllLines(s.Ini)
            For Each sLine As String In {"RootBackGroundColor=Black", "RootBackGroundImage=no", "RootTextColor=white", "BackGroundColor=Black", "TextColor=white", "BackGroundImage=no"}
                Assert.Contains(sLine, aIni)
            Next
            ' Both text colours become Black, and each background is then set to white.
            RunAnswered(s, "DOROOTTEXTCOLOR", "Color")
            RunAnswered(s, "DOTEXTCOLOR", "Color")
            ' Each file dialog gets a path of its own, so that it offers no earlier one to complete.
            Dim sRootPicture As String = Path.Combine(s.Data, "wurzel.jpg")
            Dim sStartPicture As String = Path.Combine(s.Dir, "start.jpg")
            File.WriteAllText(sRootPicture, "x")
            File.WriteAllText(sStartPicture, "x")
            RunAnswered(s, "DOROOTIMAGE", "Open", sRootPicture)
            RunAnswered(s, "DOIMAGE", "Open", sStartPicture)
            aIni = File.ReadAllLines(s.Ini)
            ' The root and start pictures are stored under separate keys, each by its full path.
            For Each sLine As String In {"RootTextColor=Black", "RootBackGroundColor=white", "TextColor=Black", "BackGroundColor=white", "RootBackGroundImage=" & sRootPicture, "BackGroundImage=" & sStartPicture}
                Assert.Contains(sLine, aIni)
            Next
        End Using
    End Sub

End Class
