Imports System.IO
Imports Xunit

''' <summary>PlayList started as FileViewer starts it, on a list and songs made here.</summary>
Public Class PlayListTests

    ''' <summary>Writes a folder's list as FileViewer does and returns its base ("Temp\name.").</summary>
    Private Shared Function WriteList(ByVal s As Suite, ByVal sFolder As String, ParamArray aSongs() As String) As String
        ' The list's name is the folder path with each "/" turned to "_", so /tmp/x/data gives
        ' _tmp_x_data.txt and _tmp_x_data.tmp in Temp; Marker and ClickSong build it the same way.
        Dim sName As String = sFolder.Replace("/", "_")
        Dim sList As String = ""
        For i As Integer = 0 To aSongs.Length - 1
            File.WriteAllText(Path.Combine(sFolder, aSongs(i)), "x")
            ' One line "track,scroll,path" per song, with scroll 300 plus 40 per earlier song:
            ' a.mp3, b.mp3, c.mp3 give 1,300 then 2,340 then 3,380.
            sList &= (i + 1) & "," & (300 + 40 * i) & "," & Path.Combine(sFolder, aSongs(i)) & vbCrLf
        Next
        File.WriteAllText(Path.Combine(s.Temp, sName & ".txt"), sList)
        File.WriteAllText(Path.Combine(s.Temp, sName & ".tmp"), "start")
        ' The base keeps its final dot; current.txt takes it after the track number, as in "2," &
        ' base.
        Return s.Temp & "\" & sName & "."
    End Function

    Private Shared Function Marker(ByVal s As Suite, ByVal sFolder As String) As String
        ' Returns the marker's text, not its path: "scrollN" for the track PlayList plays, "mark0"
        ' once it ends.
        Return File.ReadAllText(Path.Combine(s.Temp, sFolder.Replace("/", "_") & ".tmp"))
    End Function

    <Fact>
    Public Sub StartMarksAndScrollsToTheTrackAndFollowsTheNowPlayingFile()
        Using s As New Suite
            Dim sBase As String = WriteList(s, s.Data, "a.mp3", "b.mp3", "c.mp3")
            File.WriteAllText(Path.Combine(s.Temp, "current.txt"), "2," & sBase)
            Dim p As Process = s.Start("PlayList.exe", "")
            ' Track 2 is b.mp3, whose scroll value is 300 + 40 = 340.
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "scroll340"))
            Assert.True(s.Recorded().Contains("vlc --one-instance " & Path.Combine(s.Data, "b.mp3")))

            ' Rewriting current.txt while PlayList runs switches it to track 3: vlc gets c.mp3,
            ' the marker turns to scroll380, and the process keeps running.
            File.WriteAllText(Path.Combine(s.Temp, "current.txt"), "3," & sBase)
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & Path.Combine(s.Data, "c.mp3"))))
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "scroll380"))
            Assert.False(p.HasExited)
        End Using
    End Sub

    ''' <summary>Shows a folder's page in FileViewer and clicks its one song there, as the page's link does.</summary>
    Private Shared Sub ClickSong(ByVal s As Suite, ByVal sFolder As String, ByVal sSong As String)
        File.WriteAllText(Path.Combine(sFolder, sSong), "x")
        s.Run("FileViewer.exe", "GODIR " & sFolder)
        ' RUNFILE gets the track number and path as the page link passes them, then ";;;Temp=" and
        ' the folder's marker path.
        s.Run("FileViewer.exe", "RUNFILE 1," & Path.Combine(sFolder, sSong) & ";;;Temp=" & s.Temp & "\" & sFolder.Replace("/", "_") & ".tmp")
    End Sub

    ''' <summary>How many PlayList processes run from this suite's folder.</summary>
    Private Shared Function PlayLists(ByVal s As Suite) As Integer
        ' pgrep -c -f counts processes whose command line holds this suite's PlayList.exe path;
        ' App lies in a per-test folder, so other tests' programs are not counted.
        Dim oInfo As New ProcessStartInfo("pgrep", "-c -f " & Path.Combine(s.App, "PlayList.exe"))
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        Using p As Process = Process.Start(oInfo)
            Dim sCount As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return CInt(sCount)
        End Using
    End Function

    <Fact>
    Public Sub OnePlayListFollowsTheSongsClickedInTwoFolders()
        Using s As New Suite
            Dim sOther As String = Path.Combine(s.Data, "Andere")
            Directory.CreateDirectory(sOther)
            ClickSong(s, s.Data, "Rain.mp3")
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & Path.Combine(s.Data, "Rain.mp3"))))
            ' The next song is clicked once the first one plays and its page has scrolled to it.
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data).StartsWith("scroll")))
            Threading.Thread.Sleep(1000)
            ClickSong(s, sOther, "River.mp3")
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & Path.Combine(sOther, "River.mp3"))))
            ' After both clicks exactly one PlayList process must run.
            Assert.True(Suite.WaitFor(Function() PlayLists(s) = 1))
            ' FileViewer wrote the other folder's list on the click; the second field of its first
            ' line is the scroll value the marker must show.
            Dim sScroll As String = File.ReadAllLines(Path.Combine(s.Temp, sOther.Replace("/", "_") & ".txt"))(0).Split(","c)(1)
            Assert.True(Suite.WaitFor(Function() Marker(s, sOther) = "scroll" & sScroll))
        End Using
    End Sub

    <Fact>
    Public Sub EndsWithMarkZeroAndLeavesTheScrollPositionWhenNoVlcRuns()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Temp, "current.txt"), "1," & WriteList(s, s.Data, "a.mp3"))
            ' Replaces the "start" that WriteList left with 120, so the end shows whether PlayList
            ' restores the earlier marker.
            File.WriteAllText(Path.Combine(s.Temp, s.Data.Replace("/", "_") & ".tmp"), "120")
            Dim p As Process = s.Start("PlayList.exe", "")
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "scroll300"))
            For Each v As Process In Process.GetProcessesByName("vlc")
                v.Kill()
            Next
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "mark0"))
            ' With no vlc left, PlayList writes mark0, ends within 30 seconds and leaves 120 in
            ' the marker again.
            Assert.True(p.WaitForExit(30000))
            Assert.Equal("120", Marker(s, s.Data))
        End Using
    End Sub

    ''' <summary>Clicks PlayList's icon in the tray (trayer, at the top left of the display).</summary>
    Private Shared Sub ClickTray(ByVal sButton As String, Optional ByVal sThen As String = "")
        ' One xdotool chain: button 1 is a left click, 3 a right click, and sThen continues the
        ' chain, clicking the menu the right click opened.
        Process.Start("xdotool", "sleep 1 mousemove 14 16 click " & sButton & " sleep 1 " & sThen).WaitForExit()
    End Sub

    <Fact>
    Public Sub TrayClickPlaysTheNextSongAndTheMenuShowsTheFolderOrEnds()
        Using s As New Suite
            ' The page is shown before WriteList, which resets its marker to "start".
            s.Run("FileViewer.exe", "GODIR " & s.Data)
            Dim sBase As String = WriteList(s, s.Data, "a.mp3", "b.mp3")
            ' The copy lands in Dir, the working folder of every program Start launches.
            File.Copy(s.Ini, Path.Combine(s.Dir, "@.ini"))
            File.WriteAllText(Path.Combine(s.Temp, "current.txt"), "2," & sBase)
            Dim p As Process = s.Start("PlayList.exe", "")
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "scroll340"))
            ClickTray("1")
            ' From track 2 of two songs, the next one played is a.mp3.
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc --one-instance " & Path.Combine(s.Data, "a.mp3"))))

            ' Only the starts that follow stay in the record.
            File.Delete(s.Record)
            ClickTray("3", "mousemove 57 57 click 1")
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("mshta " & s.Temp & "\@.hta")))
            ' The heading links back to the folder, each "/" of its path written as two
            ' backslashes.
            Assert.Contains("<H1><a href=""#@"" onClick=""GoDirClose('" & s.Data.Replace("/", "\\") & "')""", File.ReadAllText(Path.Combine(s.Temp, "@.hta")))
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "scroll300"))

            ClickTray("3", "mousemove 57 27 click 1")
            Assert.True(p.WaitForExit(30000))
            ' The marker held "start" before PlayList began, so mark0 stays once the menu ends it.
            Assert.Equal("mark0", Marker(s, s.Data))
        End Using
    End Sub

    <Fact>
    Public Sub RandomPlayFromTheFolderOptionsPlaysOnTrayClick()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "options.ini"), "PlayRandom=yes" & vbCrLf)
            File.WriteAllText(Path.Combine(s.Temp, "current.txt"), "1," & WriteList(s, s.Data, "a.mp3", "b.mp3", "c.mp3"))
            s.Start("PlayList.exe", "")
            Assert.True(Suite.WaitFor(Function() Marker(s, s.Data) = "scroll300"))
            For i As Integer = 1 To 4
                ClickTray("1")
            Next
            ' Five starts, the first and one per click, each end with a line feed, so the split
            ' gives six parts.
            Assert.True(Suite.WaitFor(Function() s.Recorded().Split(ChrW(10)).Length = 6))
        End Using
    End Sub

End Class
