Imports System.IO
Imports System.Text
Imports Xunit

''' <summary>HTAWriter's pages and commands.</summary>
Public Class HTAWriterTests
    ''' <summary>
    ''' The registry key that this class reads and writes through the Suite helpers.
    ''' </summary>
    Private Const sKey As String = "Software\Valsano\HTAWriter"

    Private Shared Function Page(ByVal s As Suite) As String
        ' HTAWriter's page is read from s.App, next to the program, not from s.Temp as
        ' FileViewer's pages are.
        Return File.ReadAllText(Path.Combine(s.App, "HTAWriter.hta"))
    End Function

    ''' <summary>An mp3 of 200 bytes, with an ID3v1 tag at its end when an artist is given.</summary>
    Private Shared Sub WriteMp3(ByVal sFile As String, Optional ByVal sArtist As String = Nothing, Optional ByVal sAlbum As String = "")
        Dim aData(199) As Byte
        If sArtist IsNot Nothing Then
            ' An ID3v1 tag is the last 128 bytes, so here it starts at 200 - 128 = 72.
            Encoding.ASCII.GetBytes("TAG").CopyTo(aData, 72)
            ' After "TAG" (3 bytes) and the 30-byte title, the artist starts at 72 + 33 = 105, and
            ' the album starts 30 bytes later, at 72 + 63 = 135.
            Encoding.ASCII.GetBytes(sArtist).CopyTo(aData, 72 + 33)
            ' The default empty album writes no bytes and leaves that field zeroed.
            Encoding.ASCII.GetBytes(sAlbum).CopyTo(aData, 72 + 63)
        End If
        ' Without an artist, all 200 bytes stay zero and no "TAG" marker exists.
        File.WriteAllBytes(sFile, aData)
    End Sub

    <Fact>
    Public Sub DrivesPageListsDrivesWithFreeSpaceAndClearsLastPath()
        Using s As New Suite With {.OwnHome = True}
            s.SetRegistryValue(sKey, "LastPath", "alt")
            s.Run("HTAWriter.exe", "")
            ' The drive line must show "/" in bold and the free space with exactly two decimals
            ' and an optional K, M, G or T before the B.
            Assert.Matches("GoDir\('/'\)""><img src=""file:///c:/temp/hdd.gif""><strong>/</strong> [0-9]+[.,][0-9]{2} [KMGT]?B <span>Frei", Page(s))
            ' Showing the drives page must reset LastPath from "alt" to "".
            Assert.Equal("", s.RegistryValue(sKey, "LastPath"))
        End Using
    End Sub

    <Fact>
    Public Sub FolderPageListsEntriesWithTagsAndStoresLastPath()
        Using s As New Suite With {.OwnHome = True}
            Directory.CreateDirectory(Path.Combine(s.Data, "Alben"))
            WriteMp3(Path.Combine(s.Data, "mit.mp3"), "Kuenstler", "Platte")
            WriteMp3(Path.Combine(s.Data, "ohne.mp3"))
            ' The entry's folder under \MP3 is "__Band", and the page must show it as
            ' "<td>Band</td>".
            File.WriteAllText(Path.Combine(s.Data, "liste.m3u"), "#EXTM3U" & vbCrLf & "#EXTINF" & vbCrLf & "\MP3\__Band\lied.mp3" & vbCrLf)
            File.WriteAllText(Path.Combine(s.Data, "bild.jpg"), "x")
            ' kurz.m3u has only the header, and einzel.m3u has an entry lying directly in \MP3.
            ' Both must be listed as plain links by name, without ".m3u".
            File.WriteAllText(Path.Combine(s.Data, "kurz.m3u"), "#EXTM3U" & vbCrLf)
            File.WriteAllText(Path.Combine(s.Data, "einzel.m3u"), "#EXTM3U" & vbCrLf & "#EXTINF" & vbCrLf & "\MP3\lied.mp3" & vbCrLf)
            ' klein.mp3 is a single byte, too short to hold a tag, and must be listed with its
            ' full name.
            File.WriteAllText(Path.Combine(s.Data, "klein.mp3"), "x")
            s.Run("HTAWriter.exe", "GODIR " & s.Data)
            Dim sPage As String = Page(s)
            For Each sName As String In {">kurz</a>", ">einzel</a>", ">klein.mp3</a>"}
                Assert.Contains(sName, sPage)
            Next
            Assert.Contains("<strong>_Z_</strong>", sPage)
            Assert.Contains("GoDir('" & s.Dir & "')", sPage)
            Assert.Contains("GoDir('" & Path.Combine(s.Data, "Alben") & "')"">Alben</a>", sPage)
            Assert.Contains("<a name=""M"">M</a>", sPage)
            Assert.Contains("<td>Kuenstler", sPage)
            Assert.Contains("<td>Platte", sPage)
            ' ohne.mp3 has a zeroed end without "TAG", so the artist and album cells must both be
            ' "&nbsp;".
            Assert.Contains(">ohne.mp3</a></td>" & Environment.NewLine & "<td>&nbsp;</td>" & Environment.NewLine & "<td>&nbsp;</td>", sPage)
            Assert.Contains("<td>Band</td>", sPage)
            Assert.Contains("<img src=""" & Path.Combine(s.Data, "bild.jpg") & """ />", sPage)
            ' Opening a folder stores it as LastPath, and the search below relies on that value.
            Assert.Equal(s.Data, s.RegistryValue(sKey, "LastPath"))

            s.Run("HTAWriter.exe", "GODIR " & Path.Combine(s.Data, "fehlt"))
            Assert.Contains("<p>Verzeichnis existiert nicht</p>", Page(s))
        End Using
    End Sub

    <Fact>
    Public Sub SearchLooksThroughLastPathAndItsSubfolders()
        Using s As New Suite With {.OwnHome = True}
            Directory.CreateDirectory(Path.Combine(s.Data, "tief"))
            File.WriteAllText(Path.Combine(s.Data, "tief", "Regen.avi"), "x")
            File.WriteAllText(Path.Combine(s.Data, "Sonne.avi"), "x")
            s.Run("HTAWriter.exe", "GODIR " & s.Data)
            ' The search has no folder of its own; Regen.avi lies one level under the LastPath set
            ' just before, while Sonne.avi in LastPath itself does not match.
            s.Run("HTAWriter.exe", "DOCMD Reg*")
            Dim sPage As String = Page(s)
            Assert.Contains("RunFile('" & Path.Combine(s.Data, "tief", "Regen.avi") & "')", sPage)
            Assert.DoesNotContain("Sonne.avi", sPage)
            ' The search term must reappear as the value of the search box.
            Assert.Contains("value=""Reg*""", sPage)
        End Using
    End Sub

    <Fact>
    Public Sub BackAndBareDoCmdReopenLastPath()
        Using s As New Suite With {.OwnHome = True}
            ' Each command goes through the same steps. A good folder, then a missing one, must
            ' leave LastPath at s.Data, and the command must then show s.Data again.
            For Each sCommand As String In {"GOBACK", "DOCMD"}
                s.Run("HTAWriter.exe", "GODIR " & s.Data)
                s.Run("HTAWriter.exe", "GODIR " & Path.Combine(s.Data, "fehlt"))
                Assert.DoesNotContain("<H1>" & s.Data & "</H1>", Page(s))
                s.Run("HTAWriter.exe", sCommand)
                Assert.Contains("<H1>" & s.Data & "</H1>", Page(s))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RunFileStartsVlcForMediaAndShowsOtherPaths()
        Using s As New Suite With {.OwnHome = True}
            Dim sMp3 As String = Path.Combine(s.Data, "lied.mp3")
            WriteMp3(sMp3, "Kuenstler")
            Dim sVideo As String = Path.Combine(s.Data, "film.mpeg")
            File.WriteAllText(sVideo, "x")
            Dim sText As String = Path.Combine(s.Data, "text.doc")
            File.WriteAllText(sText, "x")
            s.Run("HTAWriter.exe", "RUNFILE " & sMp3)
            s.Run("HTAWriter.exe", "RUNFILE " & sVideo)
            ' Both the mp3 and the mpeg must reach vlc with only the path, and the line feed ends
            ' each record.
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("vlc " & sMp3 & vbLf) And s.Recorded().Contains("vlc " & sVideo & vbLf)))

            Dim p As Process = s.Start("HTAWriter.exe", "RUNFILE " & sText)
            Assert.True(Suite.WaitFor(Function() Suite.Visible("HTAWriter")))
            Suite.Answer("HTAWriter")
            Assert.True(p.WaitForExit(30000))
            ' For text.doc a message box must come up instead, and nothing may be recorded for it.
            Assert.DoesNotContain(sText, s.Recorded())
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCommandIsShown()
        Using s As New Suite With {.OwnHome = True}
            Dim p As Process = s.Start("HTAWriter.exe", "SOWAS")
            Assert.True(Suite.WaitFor(Function() Suite.Visible("HTAWriter")))
            Suite.Answer("HTAWriter")
            Assert.True(p.WaitForExit(30000))
        End Using
    End Sub

End Class
