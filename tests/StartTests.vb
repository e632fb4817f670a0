Imports System.IO
Imports Xunit

''' <summary>Each program started as its callers start it, on input made here.</summary>
Public Class StartTests

    <Fact>
    Public Sub FileViewerWritesTheFolderPageAndStartsMshta()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "song.mp3"), "x")
            s.Run("FileViewer.exe", "GODIR " & s.Data)
            Dim sPage As String = File.ReadAllText(Path.Combine(s.Temp, "FileViewer.hta"))
            ' FileViewer's RunFile call carries the track number before the path, "1," for the
            ' only file.
            Assert.Contains("RunFile('1," & Path.Combine(s.Data, "song.mp3"), sPage)
            Assert.Contains("mshta " & s.Temp & "\FileViewer.hta", s.Recorded())
        End Using
    End Sub

    <Fact>
    Public Sub HTAWriterWritesTheFolderPageAndStartsMshta()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "clip.avi"), "x")
            s.Run("HTAWriter.exe", "GODIR " & s.Data)
            ' HTAWriter writes its page beside its exe in App, and its RunFile call carries the
            ' path alone.
            Dim sPage As String = File.ReadAllText(Path.Combine(s.App, "HTAWriter.hta"))
            Assert.Contains("RunFile('" & Path.Combine(s.Data, "clip.avi") & "')", sPage)
            Assert.Contains("mshta " & Path.Combine(s.App, "HTAWriter.hta"), s.Recorded())
        End Using
    End Sub

    <Fact>
    Public Sub PlayListPlaysTheNowPlayingTrackInVlc()
        Using s As New Suite
            Dim sSong As String = Path.Combine(s.Data, "b.mp3")
            ' A two-track list under the base "_list.", of which only b.mp3 exists as a file;
            ' current.txt selects track 2.
            File.WriteAllText(Path.Combine(s.Temp, "_list.txt"), "1,300," & Path.Combine(s.Data, "a.mp3") & vbCrLf & "2,340," & sSong & vbCrLf)
            File.WriteAllText(Path.Combine(s.Temp, "_list.tmp"), "start")
            File.WriteAllText(Path.Combine(s.Data, "b.mp3"), "x")
            File.WriteAllText(Path.Combine(s.Temp, "current.txt"), "2," & s.Temp & "\_list.")
            Dim p As Process = s.Start("PlayList.exe", "")
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & sSong)))
            ' PlayList keeps running after starting vlc.
            Assert.False(p.HasExited)
        End Using
    End Sub

    <Fact>
    Public Sub MultiRenameRenamesTheFolderByTheRulesAndEndsCleanly()
        ' OwnHome gives the child Dir/home as HOME, so Mono reads its HKEY_CURRENT_USER from this
        ' test's own folder.
        Using s As New Suite With {.OwnHome = True}
            ' The options value is written into that registry file before the start, since a
            ' running Mono reads it only once.
            s.SetRegistryValue("Software\caltaLix\MultiRename", "options", "Track|Song")
            File.WriteAllText(Path.Combine(s.Data, "Track 1.mp3"), "x")
            Dim p As Process = s.Start("MultiRename.exe", s.Data, bErrors:=True)
            ' Confirm presses Return in the MultiRename window until a second window with that
            ' title shows, then answers it.
            Suite.Confirm("MultiRename")
            Assert.True(p.WaitForExit(30000), "MultiRename did not end")
            Assert.True(File.Exists(Path.Combine(s.Data, "Song 1.mp3")))
            Assert.Equal(0, p.ExitCode)
            ' bErrors redirected standard error, so an unhandled exception's text can be checked
            ' for here.
            Assert.DoesNotContain("Unhandled", p.StandardError.ReadToEnd())
        End Using
    End Sub

End Class
