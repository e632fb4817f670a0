' Builds the HTML of the start page into the given StringBuilder. It picks one of two icon sets
' based on the background colour and writes a fixed menu of script-driven links. It then reads the
' program's ini file line by line: each line naming an existing folder becomes a heading with open
' and explore links, and every other line that isn't a comment or setting is passed through as
' HTML. Display-name and style settings in the file apply to the next folder line. The page ends
' with a footer holding a back-to-top link and help.
Imports System.Environment
Imports System.IO
Imports System.ComponentModel
Imports System.Text

Partial Module main

  '==========================================================================================================
  Private Sub WriteStart(ByRef sb As System.Text.StringBuilder, path As String)
    Dim sCurrentPath As String
    Dim sTotal As String
    Dim sTyp As String
    Dim aLines As String()

    Dim sDisplayName As String
    Dim sStyle As String

    ' The "b" image files are used on a white background and the "w" files on any other; the
    ' comparison ignores case, so "White" also picks the first set. The module-level icon strings
    ' set here are reused by the folder headings below.
    If sFolderBackGroundColor.ToLower = "white" Then
      sImageStar = "&nbsp;"
      sIconTop = "<img src=" & g & "tb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
      sIconExplore = "<img src=" & g & "eb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
      sIconPlay = "<img src=" & g & "pb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
      sIconLink = "<img src=" & g & "lb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
      sIconShow = "<img src=" & g & "vb.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
      sIconNote = "<img src=" & g & "nb.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"
    Else
      sImageStar = "&nbsp;"
      sIconTop = "<img src=" & g & "tw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Zum Seitenanfang" & g & ">"
      sIconExplore = "<img src=" & g & "ew.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Im Explorer öffen" & g & ">"
      sIconPlay = "<img src=" & g & "pw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Abspielen" & g & ">"
      sIconLink = "<img src=" & g & "lw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Verknüpfung erstellen" & g & ">"
      sIconShow = "<img src=" & g & "vw.png" & g & " width=" & g & "25" & g & " height=" & g & "25" & g & "  border=" & g & "0" & g & " title=" & g & "Betrachten" & g & ">"
      sIconNote = "<img src=" & g & "nw.png" & g & " width=" & g & "32" & g & " height=" & g & "32" & g & "  border=" & g & "0" & g & " title=" & g & "Musik" & g & ">"

    End If

    sCurrentPath = GetValue("CurrentPath")
    If sCurrentPath Is Nothing Then sCurrentPath = ""
    ' The current path, or an empty string when none is stored, is saved as OldPath before any of
    ' the page is written.
    SetValue("OldPath", sCurrentPath)

    'zurück
    sb.AppendLine("<p>")
    sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "DoStartOptions()" & g & ">Optionen</a>")
    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoAddStartFolder()" & g & ">Ordner Hinzufügen</a>")
    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoStop()" & g & ">Musik Stop</a>")
    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoCloseWindows()" & g & ">Alle Schliessen</a>")
    sb.AppendLine("</p>")

    ' GoDirClose gets an empty string here, while the folder headings below pass the folder path.
    sb.AppendLine("<a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('')" & g & ">" & sIconUp & "</a>")

    '--Ausgabe 
    If File.Exists(sMyPath & sMyName & ".ini") = True Then
      sTotal = My.Computer.FileSystem.ReadAllText(sMyPath & sMyName & ".ini")
      ' The file is split at the system's line break, the one SetValue writes it with (CR+LF on
      ' Windows), so lines ending in another break stay joined.
      aLines = Split(sTotal, Environment.NewLine)
      ' Name and style are pending values. A display=, displayname= or style= line sets them, and
      ' they stay in force across any lines in between until the next line naming an existing
      ' folder uses and clears them.
      sDisplayName = ""
      sStyle = ""
      ' Leading spaces are stripped one at a time by jumping between StripSpace and TestSpace. An
      ' all-space line ends up empty.
      For Each sTempLine As String In aLines
        sTyp = sTempLine
        GoTo TestSpace
StripSpace:
        sTyp = sTyp.Substring(1, sTyp.Length - 1)
TestSpace:
        If sTyp.StartsWith(" ") = True Then GoTo StripSpace
        ' Tabs are removed anywhere in the line, and only after the leading spaces are gone, so a
        ' tab followed by spaces leaves those spaces in front.
        sTyp = sTyp.Replace(vbTab, "")

        ' Comment, section and recognised setting lines fall through these empty branches and
        ' write nothing.
        If True = sTyp.ToLower.StartsWith("<!--") Then
        ElseIf True = sTyp.ToLower.StartsWith("//") Then
        ElseIf True = sTyp.ToLower.StartsWith("'") Then
        ElseIf True = sTyp.ToLower.StartsWith("[") Then
        ElseIf True = sTyp.ToLower.StartsWith(";") Then

        ElseIf True = sTyp.ToLower.StartsWith("currentpath=") Then
        ElseIf True = sTyp.ToLower.StartsWith("oldpath=") Then
        ElseIf True = sTyp.ToLower.StartsWith("title=") Then
        ElseIf True = sTyp.ToLower.StartsWith("display=") Then
          ' 8 for "display=" and 12 for "displayname=" are the lengths of the keys, so the rest of
          ' the line, as written, becomes the name; "displayname=" never matches the "display="
          ' test, since its eighth character is "n".
          sDisplayName = sTyp.Substring(8, sTyp.Length - 8)
        ElseIf True = sTyp.ToLower.StartsWith("textcolor=") Then
        ElseIf True = sTyp.ToLower.StartsWith("backgroundimage=") Then
        ElseIf True = sTyp.ToLower.StartsWith("backgroundcolor=") Then
        ElseIf True = sTyp.ToLower.StartsWith("roottitle=") Then
        ElseIf True = sTyp.ToLower.StartsWith("rootbackgroundcolor=") Then
        ElseIf True = sTyp.ToLower.StartsWith("rootbackgroundimage=") Then
        ElseIf True = sTyp.ToLower.StartsWith("roottextcolor=") Then
        ElseIf True = sTyp.ToLower.StartsWith("gimp=") Then
        ElseIf True = sTyp.ToLower.StartsWith("temp=") Then
        ElseIf True = sTyp.ToLower.StartsWith("displayname=") Then
          sDisplayName = sTyp.Substring(12, sTyp.Length - 12)
        ElseIf True = sTyp.ToLower.StartsWith("style=") Then
          sStyle = sTyp.Substring(6, sTyp.Length - 6)

        ElseIf True = (sTyp.Contains("=") And (Not sTyp.Contains("<"))) Then

        ElseIf Directory.Exists(sTyp) = True Then
          ' A display name from the file is inserted as written, while the path fallback is
          ' HTML-encoded. Example: lines "displayname=Music", "style=color:red", "D:\Music" give
          ' an h2 styled color:red showing the folder icon and "Music", titled D:\Music.
          If sDisplayName = "" Then sDisplayName = System.Net.WebUtility.HtmlEncode(sTyp)
          If sStyle = "" Then
            sb.AppendLine("<h2><a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(sTyp) & "')" & g & " title=" & g & System.Net.WebUtility.HtmlEncode(sTyp) & g & ">" & sIconDir & sDisplayName & "</a>")
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(sTyp) & "')" & g & " title=" & g & System.Net.WebUtility.HtmlEncode(sTyp) & g & ">" & sIconExplore & "</a>")
            sb.AppendLine("</h2>")
          Else
            sb.AppendLine("<h2 style=" & g & sStyle & g & "><a href=" & g & "#@" & g & " onClick=" & g & "GoDirClose('" & JsArg(sTyp) & "')" & g & " title=" & g & System.Net.WebUtility.HtmlEncode(sTyp) & g & ">" & sIconDir & sDisplayName & "</a>")
            sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "Explore('" & JsArg(sTyp) & "')" & g & " title=" & g & System.Net.WebUtility.HtmlEncode(sTyp) & g & ">" & sIconExplore & "</a>")
            sb.AppendLine("</h2>")
          End If
          sDisplayName = ""
          sStyle = ""
        Else

          ' The original line, spaces and tabs included, is written, so the file can carry HTML;
          ' an empty line writes an empty line.
          sb.AppendLine(sTempLine)
        End If

      Next
    End If

    ' clear: left pushes the footer below any left-floated content the ini file wrote.
    sb.AppendLine("<p style=" & g & "clear: left;" & g & "></p>")
    sb.AppendLine("<p>&nbsp;</p>")
    sb.AppendLine("<hr>")
    sb.AppendLine("<p>")
    sb.AppendLine("<a href=" & g & "#_top" & g & ">" & sIconTop & "</a>")
    sb.AppendLine("&nbsp;<a href=" & g & "#@" & g & " onClick=" & g & "DoHelp()" & g & ">Hilfe</a>")
    sb.AppendLine("</p>")


  End Sub

End Module
