Imports System.IO
Imports Xunit

''' <summary>FileViewer's playing and the outside programs it starts (stand-ins).</summary>
Public Class FileViewerPlayTests

    <Fact>
    Public Sub RunFileOnAnMp3HandsTheSongToPlayListWhichPlaysIt()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "a.mp3"), "x")
            Dim sSong As String = Path.Combine(s.Data, "b.mp3")
            File.WriteAllText(sSong, "x")
            s.Run("FileViewer.exe", "GODIR " & s.Data)
            ' sTmp is built the same way the program names its files: s.Temp, a backslash, the
            ' folder path with "/" turned into "_", then ".tmp".
            Dim sTmp As String = s.Temp & "\" & s.Data.Replace("/", "_") & ".tmp"
            ' The RUNFILE argument is the list index "2,", the song's path, ";;;Temp=" and the
            ' folder's .tmp path.
            s.Run("FileViewer.exe", "RUNFILE 2," & sSong & ";;;Temp=" & sTmp)
            ' current.txt must hold "2," plus sTmp without its last three characters; ".../_d.tmp"
            ' becomes "2,.../_d.", with the dot kept.
            Assert.Equal("2," & sTmp.Substring(0, sTmp.Length - 3), File.ReadAllText(Path.Combine(s.Temp, "current.txt")))
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & sSong)))
            ' The second line of the folder's .txt is split on commas, and its second field is the
            ' expected scroll value; a line "2,340" gives "340".
            Dim sScroll As String = File.ReadAllLines(Path.Combine(s.Temp, s.Data.Replace("/", "_") & ".txt"))(1).Split(","c)(1)
            ' The .tmp must end up holding "scroll" plus that value, for example "scroll340", and
            ' the test polls until it does.
            Assert.True(Suite.WaitFor(Function() File.ReadAllText(Path.Combine(s.Temp, s.Data.Replace("/", "_") & ".tmp")) = "scroll" & sScroll))
        End Using
    End Sub

    <Fact>
    Public Sub RunFileOnOtherMediaTextAndUnknownTypes()
        Using s As New Suite
            Dim sList As String = Path.Combine(s.Data, "liste.m3u")
            Dim sVideo As String = Path.Combine(s.Data, "film.webm")
            Dim sSong As String = Path.Combine(s.Data, "lied.mp3")
            Dim sLink As String = Path.Combine(s.Data, "lied.txt")
            Dim sNote As String = Path.Combine(s.Data, "notiz.txt")
            For Each sFile As String In {sList, sVideo, sSong, sNote}
                File.WriteAllText(sFile, "x")
            Next
            ' lied.txt holds the song's path plus a newline, so running it must play lied.mp3.
            File.WriteAllText(sLink, sSong & Environment.NewLine)
            s.Run("FileViewer.exe", "RUNFILE " & sList)
            s.Run("FileViewer.exe", "RUNFILE 3," & sVideo)
            s.Run("FileViewer.exe", "RUNFILE " & sLink)
            s.Run("FileViewer.exe", "RUNFILE " & sNote)
            ' The missing fehlt.mp3 must record nothing, which is why only four entries are
            ' expected from five commands.
            s.Run("FileViewer.exe", "RUNFILE " & Path.Combine(s.Data, "fehlt.mp3"))
            Dim aExpected() As String = {"vlc --one-instance " & sList, "vlc " & sVideo, "vlc --one-instance " & sSong, "mshta " & s.Temp & "\FileViewer.hta"}
            ' Four records, each ending in LF, split into five parts, the last one empty; a length
            ' of 5 therefore means all four have arrived.
            Assert.True(Suite.WaitFor(Function() s.Recorded().Split(ChrW(10)).Length = 5))
            ' Both sides are sorted and the empty part is dropped, so the order in which the
            ' entries arrive does not matter. The .m3u and the linked song use --one-instance, the
            ' "3," video uses plain vlc, and the note opens mshta.
            Assert.Equal(aExpected.OrderBy(Function(x) x), s.Recorded().Split(ChrW(10)).Where(Function(x) x <> "").OrderBy(Function(x) x))
            Assert.Contains("<h3>" & sNote & "</h3>", s.Page())

            File.WriteAllText(Path.Combine(s.Data, "daten.xyz"), "x")
            ' An unknown extension such as .xyz must raise a prompt that has to be answered before
            ' the process exits.
            Dim p As Process = s.Start("FileViewer.exe", "RUNFILE " & Path.Combine(s.Data, "daten.xyz"))
            Suite.Answer("RUNFILE - main")
            Assert.True(p.WaitForExit(30000))
        End Using
    End Sub

    <Fact>
    Public Sub AppendFileEnqueuesSongsAndOneLineLists()
        Using s As New Suite
            Dim sSong As String = Path.Combine(s.Data, "lied.mp3")
            File.WriteAllText(sSong, "x")
            Dim sList As String = Path.Combine(s.Data, "eins.txt")
            File.WriteAllText(sList, sSong & Environment.NewLine)
            s.Run("FileViewer.exe", "APPENDFILE " & sSong)
            s.Run("FileViewer.exe", "APPENDFILE " & sList)
            ' Two identical enqueue lines are expected, one from the mp3 itself and one from the
            ' one-line list that points to it.
            Assert.True(Suite.WaitFor(Function() s.Recorded() = String.Concat(Enumerable.Repeat("vlc --one-instance --playlist-enqueue " & sSong & vbLf, 2))))

            ' A list of two lines is not enqueued, and the command must end in a prompt instead.
            File.WriteAllText(sList, sSong & Environment.NewLine & sSong & Environment.NewLine)
            Dim p As Process = s.Start("FileViewer.exe", "APPENDFILE " & sList)
            Suite.Answer("APPENDFILE - main")
            Assert.True(p.WaitForExit(30000))
        End Using
    End Sub

    <Fact>
    Public Sub RunDirStopAndRunProcess()
        Using s As New Suite
            s.Run("FileViewer.exe", "RUNDIR " & s.Data)
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & s.Data)))
            ' The folder must reach vlc with --one-instance, and exactly one vlc process is
            ' awaited so that DOSTOP has something to end.
            Assert.True(Suite.WaitFor(Function() Process.GetProcessesByName("vlc").Length = 1))
            s.Run("FileViewer.exe", "DOSTOP")
            Assert.True(Suite.WaitFor(Function() Process.GetProcessesByName("vlc").Length = 0))
            s.Run("FileViewer.exe", "RUNPROCESS /notepad.exe")
            ' A program given without an argument is recorded as its name, a space and the line
            ' feed.
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("notepad " & vbLf)))
        End Using
    End Sub

    <Fact>
    Public Sub PaintAndGimpGetThePicture()
        Using s As New Suite With {.OwnHome = True}
            Dim sPicture As String = Path.Combine(s.Data, "bild.png")
            File.WriteAllText(sPicture, "x")
            s.Run("FileViewer.exe", "DOPAINT " & sPicture)
            s.Run("FileViewer.exe", "DOGIMP " & sPicture)
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("mspaint " & sPicture) And s.Recorded().Contains("gimp " & sPicture)))

            ' The Gimp path is switched to one that does not exist, and the record is deleted so
            ' the check at the end sees only the new start.
            File.WriteAllText(s.Ini, File.ReadAllText(s.Ini).Replace("Gimp=/Programme/GIMP/gimp.exe", "Gimp=/fehlt/gimp.exe"))
            File.Delete(s.Record)
            Dim p As Process = s.Start("FileViewer.exe", "DOGIMP " & sPicture)
            Suite.Answer("Pfad zum Programm Gimp eingeben", "/Programme/GIMP/gimp.exe")
            Assert.True(p.WaitForExit(30000))
            ' The path typed in at the prompt must be written back to the ini, and Gimp must then
            ' be started with the picture.
            Assert.Contains("Gimp=/Programme/GIMP/gimp.exe", File.ReadAllLines(s.Ini))
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("gimp " & sPicture)))
        End Using
    End Sub

End Class
