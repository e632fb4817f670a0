Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test's copy of the suite: the output folder copied to Dir/app with its own FileViewer.ini
''' (Temp folder Dir/Temp) and PlayList setting (Dir/Temp/current.txt). Programs start as their
''' callers start them, under Mono with MONO_IOMAP=all, and the stand-ins record into Dir/record.txt.
''' </summary>
Public Class Suite
    Implements IDisposable

    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "suite-tests", Guid.NewGuid().ToString("N"))
    Public ReadOnly App As String = Path.Combine(Dir, "app")
    Public ReadOnly Temp As String = Path.Combine(Dir, "Temp")
    Public ReadOnly Data As String = Path.Combine(Dir, "data")
    Public ReadOnly Record As String = Path.Combine(Dir, "record.txt")
    Public ReadOnly Ini As String = Path.Combine(App, "FileViewer.ini")
    ''' <summary>The children's HOME while OwnHome is set: what the folder dialog offers as "Personal".</summary>
    Public ReadOnly Home As String = Path.Combine(Dir, "home")
    Public OwnHome As Boolean = False
    Private ReadOnly oStarted As New List(Of Process)
    Private Shared ReadOnly oAnswers As New List(Of Process)

    Public Shared ReadOnly Hosts() As String = {"mshta", "vlc", "notepad", "mspaint", "gimp"}

    Public Sub New(Optional ByVal bWithIni As Boolean = True)
        Dim sBin As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Suite).Assembly.Location), "..", "..", "bin"))
        Directory.CreateDirectory(App)
        Directory.CreateDirectory(Data)
        Directory.CreateDirectory(Home)
        For Each f As String In Directory.GetFiles(sBin)
            File.Copy(f, Path.Combine(App, Path.GetFileName(f)))
        Next
        If bWithIni Then
            Directory.CreateDirectory(Temp)
            File.WriteAllText(Ini, "[options]" & vbCrLf & "StandardFolder=" & vbCrLf & "CurrentPath=" & vbCrLf & "OldPath=" & vbCrLf & "LastSearch=" & vbCrLf &
                "Title=Start" & vbCrLf & "BackGroundImage=no" & vbCrLf & "TextColor=black" & vbCrLf & "BackGroundColor=white" & vbCrLf &
                "Temp=" & Temp & vbCrLf & "Gimp=/Programme/GIMP/gimp.exe" & vbCrLf & vbCrLf & "[root]" & vbCrLf &
                "RootBackGroundImage=no" & vbCrLf & "RootBackGroundColor=red" & vbCrLf & "RootTextColor=black" & vbCrLf & vbCrLf & "[html]" & vbCrLf)
        End If
        Dim sConfig As String = Path.Combine(App, "PlayList.exe.config")
        File.WriteAllText(sConfig, File.ReadAllText(sConfig).Replace("D:\Temp\current.txt", Path.Combine(Temp, "current.txt")))
    End Sub

    ''' <summary>
    ''' Starts App/exe with its arguments and returns at once. Mono parses the arguments as a
    ''' shell does, so each backslash is doubled to reach the program as it is.
    ''' </summary>
    Public Function Start(ByVal sExe As String, ByVal sArgs As String, Optional ByVal bErrors As Boolean = False) As Process
        Dim p As New Process
        p.StartInfo.FileName = "mono"
        p.StartInfo.Arguments = """" & Path.Combine(App, sExe) & """ " & sArgs.Replace("\", "\\")
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardError = bErrors
        p.StartInfo.WorkingDirectory = Dir
        p.StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        p.StartInfo.EnvironmentVariables("STANDIN_RECORD") = Record
        If OwnHome Then p.StartInfo.EnvironmentVariables("HOME") = Home
        p.Start()
        oStarted.Add(p)
        Return p
    End Function

    ''' <summary>Runs App/exe with its arguments to its end.</summary>
    Public Sub Run(ByVal sExe As String, ByVal sArgs As String)
        Dim p As Process = Start(sExe, sArgs)
        Assert.True(p.WaitForExit(60000), sExe & " " & sArgs & " did not end")
    End Sub

    ''' <summary>
    ''' Answers the next window with this title, in the background: types each text given over
    ''' the text there (a "{Name}" is pressed as that key instead) and presses Return.
    ''' </summary>
    Public Shared Sub Answer(ByVal sTitle As String, ParamArray aKeys() As String)
        Dim sKeys As String = ""
        For Each k As String In aKeys
            If k.StartsWith("{") Then
                sKeys &= "xdotool key " & k.Trim("{"c, "}"c) & "; "
            Else
                sKeys &= "xdotool key ctrl+a; xdotool type '" & k & "'; "
            End If
        Next
        ' Tried again while the window stays, in case the keys came before it took them.
        ' A dialog's buttons are windows too, and "Open" names one: the largest window is the dialog.
        ' Keys go only to that window while it has the focus (a message box dies of typed letters),
        ' and the answer ends as soon as it is gone, before the next program can show a window
        ' under the same id.
        Dim sWindows As String = "--onlyvisible --name '" & Pattern(sTitle) & "'"
        oAnswers.Add(Process.Start("bash", "-c ""xdotool search --sync " & sWindows & " >/dev/null; sleep 0.5; " &
            "w=$(for i in $(xdotool search " & sWindows & "); do eval $(xdotool getwindowgeometry --shell $i); " &
            "echo $((WIDTH * HEIGHT)) $i; done | sort -n | tail -1 | cut -d' ' -f2); " &
            "for i in 1 2 3; do timeout 5 xdotool windowfocus --sync $w || exit; sleep 0.5; " &
            "if [ x$(xdotool getwindowfocus) = x$w ]; then " & sKeys & "xdotool key Return; fi; " &
            "for t in $(seq 15); do sleep 0.2; xdotool search " & sWindows & " | grep -qx $w || exit; done; done"""))
    End Sub

    ''' <summary>
    ''' Presses Return in the window with this title, in the background, until a message with the
    ''' same title shows beside it, and then answers that with Return.
    ''' </summary>
    Public Shared Sub Confirm(ByVal sTitle As String)
        Dim sWindows As String = "--onlyvisible --name '" & Pattern(sTitle) & "'"
        oAnswers.Add(Process.Start("bash", "-c ""w=$(xdotool search --sync " & sWindows & "); " &
            "until m=$(xdotool search " & sWindows & " | grep -vx $w); do xdotool windowfocus --sync $w sleep 0.5 key Return sleep 2 || exit; done; " &
            "xdotool windowfocus --sync $m sleep 0.5 key Return"""))
    End Sub

    ''' <summary>
    ''' The whole title as xdotool's pattern: it reads a title's non-ASCII letters as several
    ''' other characters, so each of them matches any run.
    ''' </summary>
    Private Shared Function Pattern(ByVal sTitle As String) As String
        Dim sPattern As String = "^"
        For Each c As Char In sTitle
            sPattern &= If(AscW(c) > 127, ".*", c.ToString())
        Next
        Return sPattern & "$"
    End Function

    ''' <summary>Closes the next window with this title with Escape, in the background.</summary>
    Public Shared Sub Cancel(ByVal sTitle As String)
        oAnswers.Add(Process.Start("bash", "-c ""w=$(xdotool search --sync --onlyvisible --limit 1 --name '" & Pattern(sTitle) & "'); xdotool windowfocus --sync $w; sleep 0.5; xdotool key Escape"""))
    End Sub

    ''' <summary>Chooses "Personal" (Home) in the next folder dialog, in the background.</summary>
    Public Shared Sub ChooseHome()
        oAnswers.Add(Process.Start("xdotool", "search --sync --onlyvisible --limit 1 --name ""^Browse For Folder$"" windowfocus --sync %1 sleep 0.5 " &
                      "mousemove --window %1 100 87 click 1 sleep 0.5 mousemove --window %1 175 296 click 1"))
    End Sub

    ''' <summary>The page FileViewer wrote last.</summary>
    Public Function Page() As String
        Return File.ReadAllText(Path.Combine(Temp, "FileViewer.hta"))
    End Function

    ''' <summary>
    ''' The .tmp marker of a folder's open page, as a page leaves it ("start"); RefreshFolder
    ''' writes "refresh" into it.
    ''' </summary>
    Public Function Marker(ByVal sFolder As String) As String
        Dim sMarker As String = Path.Combine(Temp, sFolder.Replace("_", "@uLine@").Replace("\", "_").Replace("/", "_") & ".tmp")
        If Not File.Exists(sMarker) Then File.WriteAllText(sMarker, "start")
        Return sMarker
    End Function

    ''' <summary>
    ''' A value of the children's HKEY_CURRENT_USER (OwnHome), read from the file where Mono
    ''' keeps it, since a running Mono reads that file only once.
    ''' </summary>
    Public Function RegistryValue(ByVal sKey As String, ByVal sName As String) As String
        Dim sFile As String = RegistryFile(sKey)
        If Not File.Exists(sFile) Then Return Nothing
        Dim oValue = XDocument.Load(sFile).Root.Elements("value").FirstOrDefault(Function(x) x.Attribute("name").Value = sName)
        Return If(oValue Is Nothing, Nothing, oValue.Value)
    End Function

    Public Sub SetRegistryValue(ByVal sKey As String, ByVal sName As String, ByVal sValue As String)
        Dim sFile As String = RegistryFile(sKey)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Call New XDocument(New XElement("values", New XElement("value", New XAttribute("name", sName), New XAttribute("type", "string"), sValue))).Save(sFile)
    End Sub

    Private Function RegistryFile(ByVal sKey As String) As String
        Return Path.Combine(Home, ".mono", "registry", "CurrentUser", sKey.ToLower().Replace("\", "/"), "values.xml")
    End Function

    ''' <summary>The stand-ins' record: one line "name arguments" for each start.</summary>
    Public Function Recorded() As String
        For i As Integer = 1 To 20
            If File.Exists(Record) Then Exit For
            Thread.Sleep(250)
        Next
        Return If(File.Exists(Record), File.ReadAllText(Record), "")
    End Function

    ''' <summary>Whether a window with this title shows.</summary>
    Public Shared Function Visible(ByVal sTitle As String) As Boolean
        Dim oInfo As New ProcessStartInfo("xdotool", "search --onlyvisible --name """ & Pattern(sTitle) & """")
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        Using p As Process = Process.Start(oInfo)
            Dim sOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return sOut.Trim().Length > 0
        End Using
    End Function

    ''' <summary>Waits until the condition holds, up to 20 seconds.</summary>
    Public Shared Function WaitFor(ByVal fCondition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 80
            If fCondition() Then Return True
            Thread.Sleep(250)
        Next
        Return fCondition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In oStarted.Concat(oAnswers)
            If Not p.HasExited Then p.Kill()
        Next
        oAnswers.Clear()
        Process.Start("pkill", "xdotool").WaitForExit()
        ' A PlayList that FileViewer started would take over the next test's PlayList start.
        Process.Start("pkill", "-f " & Path.Combine(App, "PlayList.exe")).WaitForExit()
        ' Lets the tray drop the icons of the programs ended here.
        Thread.Sleep(500)
        For Each sName As String In Hosts
            For Each p As Process In Process.GetProcessesByName(sName)
                p.Kill()
            Next
        Next
    End Sub
End Class
