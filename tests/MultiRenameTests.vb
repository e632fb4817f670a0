Imports System.IO
Imports Microsoft.Win32
Imports Xunit
Imports MultiRename

''' <summary>MultiRename's form as the program builds it (its default instances), in this process.</summary>
Public Class MultiRenameTests
    Implements IDisposable
    ''' <summary>
    ''' The full path, hive included, as Registry.SetValue and GetValue require it.
    ''' </summary>
    Private Const sKey As String = "HKEY_CURRENT_USER\Software\caltaLix\MultiRename"

    Private Shared ReadOnly Property Main As frmMain
        Get
            ' This is the project's default instance, so all tests share the same form until
            ' Dispose.
            Return MultiRename.My.MyProject.Forms.frmMain
        End Get
    End Property

    Private Shared Function Names() As String()
        ' Names reads each ListEntry's Display text, which is the proposed new name.
        Return Main.lstFiles.Items.Cast(Of ListEntry)().Select(Function(x) x.Display).ToArray()
    End Function

    <Fact>
    Public Sub ListShowsEachNameWithEveryRuleAppliedInOrder()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "Track_01 a;b.tar.mp3"), "x")
            File.WriteAllText(Path.Combine(s.Data, "ohne"), "x")
            ' Rules are separated by ";", each one "search|replace", with @spb standing for ";"
            ' and @pipe for "|". "Track_01 a;b.tar.mp3" becomes "Song | 01 a;b.tar.mp3", then
            ' "Song | 01 c.tar.mp3". The rule with an empty search changes nothing. The name then
            ' becomes "Lied | 01 c.tar.mp3" and finally "Lied | 01 c.mp3", while "ohne" stays as
            ' it is.
            Registry.SetValue(sKey, "options", "Track_|Song @pipe ;a@spb|c;|leer;Song|Lied;.tar|")
            Main.Populate(s.Data)
            Assert.Equal({"Lied | 01 c.mp3", "ohne"}, Names().OrderBy(Function(x) x).ToArray())

            Dim sEmpty As String = Path.Combine(s.Data, "leer")
            Directory.CreateDirectory(sEmpty)
            ' Answer is set up before Populate, which runs on this thread and must meet the
            ' no-files prompt.
            Suite.Answer("Keine Dateien vorhanden")
            Main.Populate(sEmpty)
            Assert.Empty(Names())
        End Using
    End Sub

    <Fact>
    Public Sub RulesAddedAndClearedInOptionsAreStoredAndListedAtOnce()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "a;b|c.txt"), "x")
            Registry.SetValue(sKey, "options", "")
            Main.sPath = s.Data
            Main.Populate(s.Data)
            Dim oOptions As frmOptions = MultiRename.My.MyProject.Forms.frmOptions
            oOptions.txSuche.Text = "a;b|"
            oOptions.txErsetzen.Text = "x|"
            Raise(oOptions.btnAdd, "OnClick")
            ' ";" is stored as @spb and "|" as @pipe, and a plain "|" separates search from
            ' replacement; "a;b|" and "x|" give "a@spb@pipe|x@pipe".
            Assert.Equal("a@spb@pipe|x@pipe", Registry.GetValue(sKey, "options", Nothing))
            ' Adding a rule must refresh the list at once: "a;b|c.txt" becomes "x|c.txt".
            Assert.Equal({"x|c.txt"}, Names())
            oOptions.txSuche.Text = "c"
            oOptions.txErsetzen.Text = "d"
            Raise(oOptions.btnAdd, "OnClick")
            Assert.Equal({"x|d.txt"}, Names())
            Raise(oOptions.btnClear, "OnClick")
            Assert.Equal("", Registry.GetValue(sKey, "options", Nothing))
            ' Clearing must empty the stored rules and bring back the unchanged name.
            Assert.Equal({"a;b|c.txt"}, Names())

            oOptions.Show()
            Main.lstFiles.SelectedIndex = 0
            ' With the options form shown, a double-click must copy the selected name, without its
            ' extension, into the search field.
            Raise(Main.lstFiles, "OnDoubleClick")
            Assert.Equal("a;b|c", oOptions.txSuche.Text)
            oOptions.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickWithoutOptionsShowsPathAndProposedName()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "eins.txt"), "x")
            Registry.SetValue(sKey, "options", "")
            Main.Populate(s.Data)
            Main.lstFiles.SelectedIndex = 0
            Suite.Answer("MultiRename")
            Raise(Main.lstFiles, "OnDoubleClick")
            ' With the options form hidden, a double-click must only show the message and must not
            ' open the options form.
            Assert.False(MultiRename.My.MyProject.Forms.frmOptions.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub RenameRenamesChangedNamesSkipsTheOthersAndNeedsFiles()
        Using s As New Suite
            File.WriteAllText(Path.Combine(s.Data, "Track 1.mp3"), "1")
            File.WriteAllText(Path.Combine(s.Data, "Bild.jpg"), "2")
            Registry.SetValue(sKey, "options", "Track|Song")
            Main.sPath = s.Data
            Main.Populate(s.Data)
            Suite.Answer("MultiRename")
            Raise(Main.btnStart, "OnClick")
            ' Only "Track 1.mp3" has a changed name, so Bild.jpg must keep its name.
            Assert.Equal({"Bild.jpg", "Song 1.mp3"}, Directory.GetFiles(s.Data).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray())

            Suite.Answer("MultiRename")
            Raise(Main.btnStart, "OnClick")
            ' On the second click no name changes any more, and the two files must remain.
            Assert.Equal(2, Directory.GetFiles(s.Data).Length)
        End Using
    End Sub

    ''' <summary>
    ''' Takes the form and its tray icon away while the display still answers.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Main.Dispose()
    End Sub

    ''' <summary>Raises a control's event (OnClick, OnDoubleClick) as the mouse does.</summary>
    Private Shared Sub Raise(ByVal oControl As Control, ByVal sOn As String)
        ' OnClick and OnDoubleClick are protected, so reflection with NonPublic and Instance calls
        ' them directly, passing EventArgs.Empty.
        GetType(Control).GetMethod(sOn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, {EventArgs.Empty})
    End Sub

End Class
