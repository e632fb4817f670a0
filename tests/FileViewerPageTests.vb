Imports System.IO
Imports Xunit

''' <summary>The pages FileViewer writes for mshta, each from its start command.</summary>
Public Class FileViewerPageTests

    <Fact>
    Public Sub FirstStartAsksForTempAndGimpThenWritesIniImagesAndStartPage()
        Using s As New Suite(False)
            s.OwnHome = True
            Dim p As Process = s.Start("FileViewer.exe", "")
            Suite.Answer("Datei Browser")
            Suite.ChooseHome()
            Suite.Answer("Programmpfad zu Gimp angeben", "/Programme/GIMP/gimp.exe")
            ' WaitForExit returns False once 60000 ms pass, so a prompt that never gets answered
            ' fails the test instead of blocking it.
            Assert.True(p.WaitForExit(60000))
            ' The checks run only after the process has exited, so the ini, the two images and
            ' FileViewer.hta must all have been written into s.Home before it quits.
            Dim aIni() As String = File.ReadAllLines(s.Ini)
            Assert.Contains("Temp=" & s.Home, aIni)
            Assert.Contains("Gimp=/Programme/GIMP/gimp.exe", aIni)
            Assert.Contains("[root]", aIni)
            Assert.Contains("[html]", aIni)
            Assert.True(File.Exists(Path.Combine(s.Home, "nopic.png")))
            Assert.True(File.Exists(Path.Combine(s.Home, "favicon.ico")))
            Assert.Contains("Ordner Hinzufügen", File.ReadAllText(Path.Combine(s.Home, "FileViewer.hta")))
            Assert.Contains("mshta " & s.Home & "\FileViewer.hta", s.Recorded())
        End Using
    End Sub

    <Fact>
    Public Sub StartPageCopiesTheHtmlLinesAndLinksTheFolderLines()
        Using s As New Suite
            Dim sRock As String = Path.Combine(s.Data, "Rock 'n' Roll")
            Directory.CreateDirectory(sRock)
            ' These lines go after the ini's sections. The html line must come back verbatim on
            ' the start page. The Display and Style values must show up as link text and as a
            ' heading style, and each bare path line must become a GoDirClose link.
            File.AppendAllText(s.Ini, "<p>Willkommen</p>" & vbCrLf & "Display=Musik" & vbCrLf & "Style=color: red" & vbCrLf & s.Data & vbCrLf & sRock & vbCrLf)
            s.Run("FileViewer.exe", "GODIR Start")
            Dim sPage As String = s.Page()
            Assert.Contains("<p>Willkommen</p>", sPage)
            Assert.Contains("<h2 style=""color: red""><a href=""#@"" onClick=""GoDirClose('" & s.Data & "')""", sPage)
            Assert.Contains("onClick=""GoDirClose('" & sRock.Replace("'", "\u0027") & "')""", sPage)
            Assert.Contains("Musik</a>", sPage)
            ' Besides the ini content, the start page must carry these fixed menu links.
            For Each sLink As String In {"DoStartOptions()"">Optionen", "Ordner Hinzufügen", "Musik Stop", "Alle Schliessen"}
                Assert.Contains(sLink, sPage)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DrivesPageListsEachDriveWithItsFreeSpace()
        Using s As New Suite
            s.Run("FileViewer.exe", "GODIR")
            Dim sPage As String = s.Page()
            ' GODIR without a path yields the drives page, and the root "/" is expected as one of
            ' its links.
            Assert.Contains("onClick=""GoDirClose('/')""", sPage)
            ' The free space is digits with dots or commas, a non-breaking space, an optional K,
            ' M, G or T and a B; for example "12,5&nbsp;GB&nbsp;Frei" matches.
            Assert.Matches("<p>[0-9.,]+&nbsp;[KMGT]?B&nbsp;Frei</p>", sPage)
        End Using
    End Sub

    <Fact>
    Public Sub FolderPageShowsEntriesTakesOptionsFromAboveAndStoresThePaths()
        Using s As New Suite
            ' options.ini lies in s.Data, one level above Musik. The colours checked later on
            ' Musik's page must therefore be taken from the parent folder.
            File.WriteAllText(Path.Combine(s.Data, "options.ini"), "Title=Oben" & vbCrLf & "BackGroundColor=#102030" & vbCrLf & "TextColor=yellow" & vbCrLf & "IndexFile=yes" & vbCrLf & "ShowImages=yes" & vbCrLf)
            Dim sFolder As String = Path.Combine(s.Data, "Musik")
            Directory.CreateDirectory(Path.Combine(sFolder, "Unterordner"))
            Dim sRock As String = Path.Combine(sFolder, "Rock 'n' Roll")
            Directory.CreateDirectory(sRock)
            ' Verweis.txt and Zurueck.txt both hold s.Data, the second with a trailing newline,
            ' and Rock.txt holds a folder path with apostrophes; all three are meant to act as
            ' link files.
            File.WriteAllText(Path.Combine(sFolder, "Verweis.txt"), s.Data)
            File.WriteAllText(Path.Combine(sFolder, "Zurueck.txt"), s.Data & Environment.NewLine)
            File.WriteAllText(Path.Combine(sFolder, "Rock.txt"), sRock)
            File.WriteAllText(Path.Combine(sFolder, "Lied.mp3"), "x")
            File.WriteAllText(Path.Combine(sFolder, "Bild.jpg"), "x")
            ' Opening s.Data first makes it the previous folder, which the ini must then hold as
            ' OldPath.
            s.Run("FileViewer.exe", "GODIR " & s.Data)
            s.Run("FileViewer.exe", "GODIR " & sFolder)
            Dim sPage As String = s.Page()
            Assert.Contains("GoDirClose('" & Path.Combine(sFolder, "Unterordner") & "')", sPage)
            ' The closing quote and ">" tie this check to a link back to s.Data, not to any longer
            ' path that starts with it.
            Assert.Contains("GoDirClose('" & s.Data & "')"">", sPage)
            ' Once for the subfolder, once for the link to it.
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(sPage, Text.RegularExpressions.Regex.Escape("GoDirClose('" & sRock.Replace("'", "\u0027") & "')")).Count)
            ' Five files are written, but the count must be 2, Lied.mp3 and Bild.jpg; the three
            ' .txt link files are not counted.
            Assert.Contains("<h1>2 Dateien</h1>", sPage)
            Assert.DoesNotContain("<a name=""Z""", sPage)
            ' The RunFile argument starts with "2," before the path, and the same "2," prefix is
            ' expected in the stored .txt list.
            Assert.Contains("RunFile('2," & Path.Combine(sFolder, "Lied.mp3"), sPage)
            Assert.Contains("<img src=""" & Path.Combine(sFolder, "Bild.jpg"), sPage)
            Assert.Contains("<a href=""#Z"">", sPage)
            Assert.Contains("background-color: #102030", sPage)
            Assert.Contains("color: yellow", sPage)
            Dim aIni() As String = File.ReadAllLines(s.Ini)
            Assert.Contains("CurrentPath=" & sFolder, aIni)
            Assert.Contains("OldPath=" & s.Data, aIni)
            ' Stored names are the folder path with every "/" replaced by "_"; a folder "/d/Musik"
            ' gives "_d_Musik.txt" and "_d_Musik.tmp" in s.Temp.
            Dim sName As String = sFolder.Replace("/", "_")
            Assert.Contains("2,", File.ReadAllText(Path.Combine(s.Temp, sName & ".txt")))
            Assert.True(File.Exists(Path.Combine(s.Temp, sName & ".tmp")))

            ' Deleting the page makes each check below read a page written by its own command, not
            ' one left over from the previous run.
            File.Delete(Path.Combine(s.Temp, "FileViewer.hta"))
            s.Run("FileViewer.exe", "GOBACK")
            Assert.Contains("<H1><a href=""#@"" onClick=""GoDirClose('" & sFolder & "')""", s.Page())
            ' A folder that does not exist must fall back to the drives page, recognised by its
            ' "/" link.
            s.Run("FileViewer.exe", "GODIR " & Path.Combine(s.Data, "fehlt"))
            Assert.Contains("onClick=""GoDirClose('/')""", s.Page())
            ' GOLAST after the failed GODIR must bring back sFolder, not the missing folder.
            s.Run("FileViewer.exe", "GOLAST")
            Assert.Contains("<H1><a href=""#@"" onClick=""GoDirClose('" & sFolder & "')""", s.Page())
            ' The quotes around a path with spaces and apostrophes must be dropped. The search
            ' box's DoCmd call then joins the escaped path, "?" and the typed value.
            s.Run("FileViewer.exe", "GODIR """ & sRock & """")
            Assert.Contains("<H1><a href=""#@"" onClick=""GoDirClose('" & sRock.Replace("'", "\u0027") & "')""", s.Page())
            Assert.Contains("DoCmd('" & sRock.Replace("'", "\u0027") & "?'+myForm.Eingabe.value)", s.Page())
        End Using
    End Sub

    <Fact>
    Public Sub ProblemNamesAreRenamedOverAnotherFileOnlyWhenAsked()
        Using s As New Suite
            ' The name with an apostrophe and the already existing "Rock`n - renamed.mp3" set up a
            ' clash between the two names.
            File.WriteAllText(Path.Combine(s.Data, "Rock'n.mp3"), "neu")
            Dim sOther As String = Path.Combine(s.Data, "Rock`n - renamed.mp3")
            File.WriteAllText(sOther, "alt")
            Dim p As Process = s.Start("FileViewer.exe", "GODIR " & s.Data)
            Suite.Answer("Sub WriteFolder")
            Suite.Answer("Datei überschreiben")
            Assert.True(p.WaitForExit(60000))
            ' After both answers, the other file must still hold "alt" and the original name must
            ' remain, so this answer to the overwrite question leaves both files as they were.
            Assert.Equal("alt", File.ReadAllText(sOther))
            Assert.True(File.Exists(Path.Combine(s.Data, "Rock'n.mp3")))
        End Using
    End Sub

    <Fact>
    Public Sub SearchListsMatchesInAllSubfoldersAndStoresTheSearch()
        Using s As New Suite
            Directory.CreateDirectory(Path.Combine(s.Data, "a", "b"))
            File.WriteAllText(Path.Combine(s.Data, "a", "b", "Regen.mp3"), "x")
            File.WriteAllText(Path.Combine(s.Data, "Sonne.mp3"), "x")
            ' DOCMD takes "folder?term". Regen.mp3, two folders down, must be found, while
            ' Sonne.mp3 at the top does not match.
            s.Run("FileViewer.exe", "DOCMD " & s.Data & "?Reg")
            Dim sPage As String = s.Page()
            Assert.Contains("<h1>Suche Reg*</h1>", sPage)
            Assert.Contains(Path.Combine(s.Data, "a", "b", "Regen.mp3"), sPage)
            Assert.DoesNotContain("Sonne.mp3", sPage)
            ' The term is stored with a "*" appended, matching the "Reg*" in the page heading.
            Assert.Contains("LastSearch=?Reg*", File.ReadAllLines(s.Ini))
        End Using
    End Sub

    <Fact>
    Public Sub FilePageShowsInfoContentAndLinks()
        Using s As New Suite
            Dim sText As String = Path.Combine(s.Data, "notiz.txt")
            File.WriteAllText(sText, "<b>fett</b>")
            s.Run("FileViewer.exe", "DOSHOWFILE " & sText)
            Dim sPage As String = s.Page()
            Assert.Contains("<h3>" & sText & "</h3>", sPage)
            ' Angle brackets must come out as "&lt" and "&gt" without semicolons; "<b>" is
            ' expected as "&ltb&gt".
            Assert.Contains("<pre>&ltb&gtfett&lt/b&gt</pre>", sPage)
            Assert.Contains(">Umbenennen</a>", sPage)

            Dim sBinary As String = Path.Combine(s.Data, "daten.bin")
            File.WriteAllText(sBinary, "x")
            s.Run("FileViewer.exe", "DOSHOWFILE " & sBinary)
            ' daten.bin holds only the text "x", yet its page must say binary data.
            Assert.Contains("<pre>Binäre Daten</pre>", s.Page())

            Dim sLink As String = Path.Combine(s.Data, "ordner.txt")
            ' A .txt whose whole content is a folder path must get an open-folder link.
            File.WriteAllText(sLink, s.Home)
            s.Run("FileViewer.exe", "DOSHOWFILE " & sLink)
            Assert.Contains(">Ordner Öffnen</a>", s.Page())

            ' The same .txt, now holding a file path plus a newline, must get a shortcut link
            ' instead.
            File.WriteAllText(sLink, sBinary & Environment.NewLine)
            s.Run("FileViewer.exe", "DOSHOWFILE " & sLink)
            Assert.Contains(">Verknüpfung</a>", s.Page())
            Assert.Contains("mshta " & s.Temp & "\FileViewer.hta", s.Recorded())
        End Using
    End Sub

    <Fact>
    Public Sub HelpPageIsShownWithMshta()
        Using s As New Suite
            s.Run("FileViewer.exe", "DOHELP")
            ' s.Page must hold the help heading, and the record must show that mshta was started
            ' for the page in s.Temp.
            Assert.Contains("<h3>Anleitung zur Bedienung</h3>", s.Page())
            Assert.Contains("mshta " & s.Temp & "\FileViewer.hta", s.Recorded())
        End Using
    End Sub

    <Fact>
    Public Sub DebugCloseWindowsAndUnknownCommands()
        Using s As New Suite
            Dim p As Process = s.Start("FileViewer.exe", "DODEBUG hallo")
            ' The message box has to be visible before Answer is called, so the test waits for it
            ' first.
            Assert.True(Suite.WaitFor(Function() Suite.Visible("FileViewer")))
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))

            p = s.Start("FileViewer.exe", "SOWASGIBTSNICHT x")
            ' An unknown command must raise a prompt titled with the command error from main, and
            ' the process ends once it is answered.
            Suite.Answer("Unbekannter Befehl - main")
            Assert.True(p.WaitForExit(30000))

            ' An mshta window is started from outside, so DOCLOSEWINDOWS has something to close.
            Dim pWindow As Process = Process.Start("/mshta.exe", "alt.hta")
            Assert.True(Suite.WaitFor(Function() Process.GetProcessesByName("mshta").Length > 0))
            s.Run("FileViewer.exe", "DOCLOSEWINDOWS")
            ' Exactly one mshta process must remain afterwards, and the page checked next must be
            ' the start page.
            Assert.True(Suite.WaitFor(Function() Process.GetProcessesByName("mshta").Length = 1))
            Assert.Contains("Alle Schliessen", s.Page())
        End Using
    End Sub

End Class
