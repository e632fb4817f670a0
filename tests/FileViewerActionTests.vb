Imports System.IO
Imports Xunit

''' <summary>The file and folder actions behind the links of FileViewer's pages.</summary>
Public Class FileViewerActionTests

    ''' <summary>
    ''' Three renames run against one file. The first renames it, the second is answered with no
    ''' keys and changes nothing, and the third clears the name field and must also leave the file
    ''' alone.
    ''' </summary>
    <Fact>
    Public Sub RenameOffersTheNameRenamesRefreshesAndShowsTheFile()
        Using s As New Suite
            Dim sFile As String = Path.Combine(s.Data, "alt.txt")
            File.WriteAllText(sFile, "x")
            ' The marker lives in the file's own folder. After a rename that succeeds, it is
            ' expected to read "refresh".
            Dim sMarker As String = s.Marker(s.Data)
            Dim p As Process = s.Start("FileViewer.exe", "DORENAMEFILE " & sFile)
            ' The answer is "neu" with no extension, yet neu.txt is expected below, so the old
            ' extension is kept.
            Suite.Answer(sFile, "neu")
            Assert.True(p.WaitForExit(30000))
            Assert.True(File.Exists(Path.Combine(s.Data, "neu.txt")))
            Assert.False(File.Exists(sFile))
            Assert.Equal("refresh", File.ReadAllText(sMarker))
            ' The page names the renamed file by its full path inside an h3.
            Assert.Contains("<h3>" & Path.Combine(s.Data, "neu.txt") & "</h3>", s.Page())

            sFile = Path.Combine(s.Data, "neu.txt")
            ' Resetting the marker to "start" lets the assert after this run tell whether this run
            ' refreshed anything.
            File.WriteAllText(sMarker, "start")
            p = s.Start("FileViewer.exe", "DORENAMEFILE " & sFile)
            ' With no keys sent, the offered name stays as it is. The file keeps its name and the
            ' marker keeps "start", so no refresh is expected.
            Suite.Answer(sFile)
            Assert.True(p.WaitForExit(30000))
            Assert.True(File.Exists(sFile))
            Assert.Equal("start", File.ReadAllText(sMarker))

            ' FileViewer.hta is removed before the third run. The page asserted at the end must
            ' then show the file again even though the name was cleared.
            File.Delete(Path.Combine(s.Temp, "FileViewer.hta"))
            p = s.Start("FileViewer.exe", "DORENAMEFILE " & sFile)
            ' Ctrl+A then BackSpace leave the name field empty. An empty name must not rename the
            ' file.
            Suite.Answer(sFile, "{ctrl+a}", "{BackSpace}")
            Assert.True(p.WaitForExit(30000))
            Assert.True(File.Exists(sFile))
            Assert.Contains("<h3>" & sFile & "</h3>", s.Page())
        End Using
    End Sub

    <Fact>
    Public Sub MoveAndCopyTakeTheTargetFromTheSaveDialog()
        ' OwnHome gives the suite a Home folder apart from Data, which serves as the move target.
        Using s As New Suite With {.OwnHome = True}
            Dim sFile As String = Path.Combine(s.Data, "lied.mp3")
            File.WriteAllText(sFile, "x")
            Dim sMarker As String = s.Marker(s.Data)
            Dim p As Process = s.Start("FileViewer.exe", "DOMOVEFILE " & sFile)
            ' The save dialog is answered with the full target path, so the file ends up under
            ' exactly that name in Home.
            Suite.Answer("Datei Verschieben", Path.Combine(s.Home, "lied.mp3"))
            Assert.True(p.WaitForExit(30000))
            Assert.True(File.Exists(Path.Combine(s.Home, "lied.mp3")))
            Assert.False(File.Exists(sFile))
            ' A move refreshes the marker of the source folder, Data.
            Assert.Equal("refresh", File.ReadAllText(sMarker))

            sFile = Path.Combine(s.Home, "lied.mp3")
            ' Copying from Home back into Data under a new name must leave the source in place.
            p = s.Start("FileViewer.exe", "DOCOPYFILE " & sFile)
            Suite.Answer("Datei Kopieren", Path.Combine(s.Data, "kopie.mp3"))
            Assert.True(p.WaitForExit(30000))
            Assert.True(File.Exists(Path.Combine(s.Data, "kopie.mp3")))
            Assert.True(File.Exists(sFile))

            ' The copy target already exists with the content "alt".
            File.WriteAllText(Path.Combine(s.Data, "kopie.mp3"), "alt")
            p = s.Start("FileViewer.exe", "DOCOPYFILE " & sFile)
            ' After the save dialog is confirmed, a second window titled FileViewer appears. The
            ' way the test answers it must leave "alt" in the target, so nothing is overwritten.
            Suite.Answer("Datei Kopieren", Path.Combine(s.Data, "kopie.mp3"), "{Return sleep 1}")
            Assert.True(Suite.WaitFor(Function() Suite.Visible("FileViewer")))
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))
            Assert.Equal("alt", File.ReadAllText(Path.Combine(s.Data, "kopie.mp3")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteAsksFirstAndKeepsProtectedFolders()
        Using s As New Suite
            Dim sFile As String = Path.Combine(s.Data, "weg.txt")
            File.WriteAllText(sFile, "x")
            Dim p As Process = s.Start("FileViewer.exe", "DODELETEFILE " & sFile)
            ' Confirming "Datei löschen" removes the file.
            Suite.Answer("Datei löschen")
            Assert.True(p.WaitForExit(30000))
            Assert.False(File.Exists(sFile))

            Dim sFolder As String = Path.Combine(s.Data, "Ordner")
            Directory.CreateDirectory(sFolder)
            ' Protected=yes in the folder's options.ini keeps it from being deleted. A FileViewer
            ' window appears in place of the delete question.
            File.WriteAllText(Path.Combine(sFolder, "options.ini"), "Protected=yes" & vbCrLf)
            p = s.Start("FileViewer.exe", "DODELETEFOLDER " & sFolder)
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))
            Assert.True(Directory.Exists(sFolder))

            ' With Protected=no, the "Ordner löschen" question appears and the folder goes. The
            ' marker of the parent folder, Data, is then refreshed.
            File.WriteAllText(Path.Combine(sFolder, "options.ini"), "Protected=no" & vbCrLf)
            Dim sMarker As String = s.Marker(s.Data)
            p = s.Start("FileViewer.exe", "DODELETEFOLDER " & sFolder)
            Suite.Answer("Ordner löschen")
            Assert.True(p.WaitForExit(30000))
            Assert.False(Directory.Exists(sFolder))
            Assert.Equal("refresh", File.ReadAllText(sMarker))
        End Using
    End Sub

    <Fact>
    Public Sub NewFolderGetsUnprotectedOptionsAndAnExistingNameIsRefused()
        Using s As New Suite
            Dim p As Process = s.Start("FileViewer.exe", "DONEWFOLDER " & s.Data)
            Suite.Answer("Neuen Ordner erstellen", "Neu")
            Assert.True(p.WaitForExit(30000))
            ' A new folder gets an options.ini whose Title is the folder name and whose Protected
            ' is no.
            Dim aOptions() As String = File.ReadAllLines(Path.Combine(s.Data, "Neu", "options.ini"))
            Assert.Contains("Title=Neu", aOptions)
            Assert.Contains("Protected=no", aOptions)

            ' Deleting options.ini lets the last assert catch it if the refused second creation
            ' wrote one again.
            File.Delete(Path.Combine(s.Data, "Neu", "options.ini"))
            p = s.Start("FileViewer.exe", "DONEWFOLDER " & s.Data)
            Suite.Answer("Neuen Ordner erstellen", "Neu")
            ' Entering a name that already exists brings up a FileViewer window in place of a new
            ' folder.
            Assert.True(Suite.WaitFor(Function() Suite.Visible("FileViewer")))
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))
            Assert.False(File.Exists(Path.Combine(s.Data, "Neu", "options.ini")))
        End Using
    End Sub

    <Fact>
    Public Sub LinksAreWrittenForTheChosenFolders()
        Using s As New Suite
            s.OwnHome = True
            ' The chosen folder's full path is written, with nothing else, into home.txt in the
            ' folder passed.
            Dim p As Process = s.Start("FileViewer.exe", "DOADDFOLDER " & s.Data)
            Suite.ChooseHome()
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(s.Home, File.ReadAllText(Path.Combine(s.Data, "home.txt")))

            ' One name has an extension and one has none. The link file is the name without its
            ' extension plus ".txt", for example lied.mp3 becomes lied.txt and notiz becomes
            ' notiz.txt. Its trimmed content is the full path of the linked file.
            For Each sName As String In {"lied.mp3", "notiz"}
                Dim sFile As String = Path.Combine(s.Data, sName)
                File.WriteAllText(sFile, "x")
                p = s.Start("FileViewer.exe", "ADDLINK " & sFile)
                Suite.ChooseHome()
                Assert.True(p.WaitForExit(30000))
                Assert.Equal(sFile, File.ReadAllText(Path.Combine(s.Home, Path.GetFileNameWithoutExtension(sName) & ".txt")).Trim())
            Next

            ' Adding a start folder writes its name as Display= to the ini. WriteStart then turns
            ' that entry into a GoDirClose link on the start page.
            p = s.Start("FileViewer.exe", "DOADDSTARTFOLDER")
            Suite.ChooseHome()
            Assert.True(p.WaitForExit(30000))
            Assert.Contains("Display=home", File.ReadAllLines(s.Ini))
            Assert.Contains("GoDirClose('" & s.Home & "')", s.Page())
        End Using
    End Sub

    <Fact>
    Public Sub AddLinkCancelledWritesTheLinkIntoTheStandardFolder()
        Using s As New Suite
            Directory.CreateDirectory(Path.Combine(s.Dir, "Links"))
            ' The replacement inserts the Links path right after "StandardFolder=". The ini
            ' therefore needs that key, and any value it already had would follow the inserted
            ' path.
            File.WriteAllText(s.Ini, File.ReadAllText(s.Ini).Replace("StandardFolder=", "StandardFolder=" & Path.Combine(s.Dir, "Links") & "\"))
            Dim sFile As String = Path.Combine(s.Data, "lied.mp3")
            File.WriteAllText(sFile, "x")
            Dim p As Process = s.Start("FileViewer.exe", "ADDLINK " & sFile)
            ' Cancelling the folder browser leads to the "Verknüpfung erstellen" question.
            ' Answering it writes the link into StandardFolder.
            Suite.Cancel("Browse For Folder")
            Suite.Answer("Verknüpfung erstellen")
            ' The process is not waited on here. The test waits until the link file appears.
            Assert.True(Suite.WaitFor(Function() File.Exists(Path.Combine(s.Dir, "Links", "lied.txt"))))
            Assert.Equal(sFile, File.ReadAllText(Path.Combine(s.Dir, "Links", "lied.txt")).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub AddLinkStandardWithoutAStandardFolderAsksForItAndStoresIt()
        Using s As New Suite(False) With {.OwnHome = True}
            Dim sFile As String = Path.Combine(s.Data, "lied.mp3")
            File.WriteAllText(sFile, "x")
            Dim p As Process = s.Start("FileViewer.exe", "ADDLINKSTANDARD " & sFile)
            ' In this first block the ini is expected to appear only during the run. The order of
            ' steps is: the file browser question, a folder choice, the GIMP path, then a second
            ' folder choice for the link.
            Suite.Answer("Datei Browser")
            Suite.ChooseHome()
            Suite.Answer("Programmpfad zu Gimp angeben", "/Programme/GIMP/gimp.exe")
            Assert.True(Suite.WaitFor(Function() File.Exists(s.Ini)))
            Suite.ChooseHome()
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(sFile, File.ReadAllText(Path.Combine(s.Home, "lied.txt")).Trim())
            ' The chosen folder is stored as StandardFolder with a trailing backslash.
            Assert.Contains("StandardFolder=" & s.Home & "\", File.ReadAllLines(s.Ini))
        End Using
        Using s As New Suite With {.OwnHome = True}
            Dim sFile As String = Path.Combine(s.Data, "lied.mp3")
            File.WriteAllText(sFile, "x")
            Dim p As Process = s.Start("FileViewer.exe", "ADDLINKSTANDARD " & sFile)
            ' With the suite's default setup, a single folder choice is enough.
            Suite.ChooseHome()
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(sFile, File.ReadAllText(Path.Combine(s.Home, "lied.txt")).Trim())
            Assert.Contains("StandardFolder=" & s.Home & "\", File.ReadAllLines(s.Ini))
        End Using
    End Sub

    <Fact>
    Public Sub MoveHereAndMultiMoveMoveTheFiles()
        Using s As New Suite
            s.OwnHome = True
            Dim sFile As String = Path.Combine(s.Home, "eins.mp3")
            File.WriteAllText(sFile, "x")
            Dim p As Process = s.Start("FileViewer.exe", "DOMOVEHERE " & s.Data)
            ' The Open dialog is answered with a file in Home, and that file is moved into Data.
            Suite.Answer("Open", sFile)
            Assert.True(p.WaitForExit(30000))
            Assert.True(File.Exists(Path.Combine(s.Data, "eins.mp3")))

            ' zwei.mp3 exists in both Data and Home. options.ini exists only in Data.
            File.WriteAllText(Path.Combine(s.Data, "options.ini"), "Title=Daten" & vbCrLf)
            File.WriteAllText(Path.Combine(s.Data, "zwei.mp3"), "x")
            File.WriteAllText(Path.Combine(s.Home, "zwei.mp3"), "schon da")
            p = s.Start("FileViewer.exe", "DOMULTIMOVE " & s.Data)
            Suite.ChooseHome()
            ' The name clash on zwei.mp3 brings up a FileViewer window.
            Assert.True(Suite.WaitFor(Function() Suite.Visible("FileViewer")))
            Suite.Answer("FileViewer")
            Assert.True(p.WaitForExit(30000))
            ' eins.mp3 is moved to Home. zwei.mp3 and options.ini stay in Data.
            Assert.True(File.Exists(Path.Combine(s.Home, "eins.mp3")))
            Assert.True(File.Exists(Path.Combine(s.Data, "zwei.mp3")))
            Assert.True(File.Exists(Path.Combine(s.Data, "options.ini")))
        End Using
    End Sub

    <Fact>
    Public Sub EditAndNewFileStartNotepad()
        Using s As New Suite
            Dim sFile As String = Path.Combine(s.Data, "notiz.txt")
            File.WriteAllText(sFile, "x")
            ' Run is used here because no dialog needs answering. The editor call is checked
            ' through the recorded command line.
            s.Run("FileViewer.exe", "DOEDITFILE " & sFile)
            Assert.Contains("notepad " & sFile, s.Recorded())

            ' A new file named "liste" becomes liste.txt in s.Dir. It starts with an [options]
            ' section, holds an [html] section and is opened in notepad by its bare name.
            Dim p As Process = s.Start("FileViewer.exe", "DONEWFILE?")
            Suite.Answer("Neue Datei", "liste")
            Assert.True(p.WaitForExit(30000))
            Dim aLines() As String = File.ReadAllLines(Path.Combine(s.Dir, "liste.txt"))
            Assert.Equal("[options]", aLines(0))
            Assert.Contains("[html]", aLines)
            Assert.True(Suite.WaitFor(Function() s.Recorded().Contains("notepad liste.txt")))
        End Using
    End Sub

End Class
