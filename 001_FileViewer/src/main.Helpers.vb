' Helpers for the main module that format byte counts as readable sizes, save a path as a link
' text file in a folder the user picks, and mark a folder's temp file for refresh. AddLink acts on
' the folder dialog's result: it either writes the link file or starts the program's own
' executable again with an ADDLINKSTANDARD argument. RefreshFolder builds its file names from
' sTempPath.
Imports System.IO
Imports System.Text

Partial Module main
    'köztes változók:

    Public Function MakeNiceSize(ByVal size As Double, Optional ByVal mode As String = "auto") As String
        Dim powers() As String = {"B", "KB", "MB", "GB", "TB", "PB", "EB"}
        Dim cnt As Integer = 0
        Dim sRet As String = ""

        ' Auto mode divides by 1024 until the value is under 1024, so 1536 becomes 1.5 with cnt 1
        ' and gives "1.50 KB"; a value under 1024 bytes is shown unrounded.
        If mode = "auto" Then
            While size >= 1024
                size = size / 1024
                cnt = cnt + 1
            End While
            If cnt = 0 Then
                sRet = size.ToString & " " & powers(cnt)
            Else
                sRet = Math.Round(size, 2).ToString("#0.00") & " " & powers(cnt)
            End If
        ElseIf mode <> "auto" Then
            ' A named unit divides until that unit is reached, so 3145728 with "MB" gives "3.00
            ' MB"; an unknown unit returns the whole byte count.
            If powers.Contains(mode) Then
                While powers(cnt) <> mode
                    size = size / 1024
                    cnt = cnt + 1
                End While
            Else
                Return size.ToString("#0") & " B"
            End If
            sRet = Math.Round(size, 2).ToString("#0.00") & " " & powers(cnt)
        End If

        ' Removes the culture's decimal separator followed by "00", so "3.00 MB" becomes "3 MB"
        ' where the separator is ".".
        sRet = sRet.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "00", "")
        Return sRet
    End Function

    Public Sub AddLink(ByVal link As String)
        Dim sFN As String = ""
        ' A folder's link is named after its last path segment with .txt added.
        If Directory.Exists(link) Then
            'keresett link egy mappa:
            sFN = link.Substring(link.LastIndexOfAny({"\"c, "/"c}) + 1, link.Length - link.LastIndexOfAny({"\"c, "/"c}) - 1) & ".txt"
        Else
            sFN = link.Substring(link.LastIndexOfAny({"\"c, "/"c}) + 1, link.Length - link.LastIndexOfAny({"\"c, "/"c}) - 1)
            ' A file's link takes its name with the last extension swapped for .txt, e.g.
            ' report.pdf gives report.txt; a name without one gets .txt added.
            sFN = sFN.Substring(0, If(sFN.LastIndexOf(".") >= 0, sFN.LastIndexOf("."), sFN.Length)) & ".txt"
        End If

        'mappa kiválasztása:
        Dim fbdLink As New FolderBrowserDialog()
        If fbdLink.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The link is written only when the chosen path has no trailing separator, as UTF-8,
            ' replacing any existing file.
            If Not (fbdLink.SelectedPath.EndsWith("\") Or fbdLink.SelectedPath.EndsWith("/")) Then
                sFN = fbdLink.SelectedPath & "\" & sFN
                Dim sW As New StreamWriter(sFN, False, Encoding.UTF8)
                sW.WriteLine(link)
                sW.Close()
            End If
        Else
            'nem választott mappát, most meg újra kell magát hívnia...
            Dim p As New Process
            ' When the dialog is not confirmed, the program's own executable starts again, with
            ' the link passed in an ADDLINKSTANDARD argument.
            p.StartInfo.UseShellExecute = True
            p.StartInfo.RedirectStandardOutput = False
            p.StartInfo.FileName = sMyPath & sMyName & ".exe"
            p.StartInfo.Arguments = "ADDLINKSTANDARD " & link & ";;;cData"
            p.Start()
        End If
    End Sub

    Private Sub RefreshFolder(ByVal sPath As String)
        Dim sRet As String = ""
        ' ROOT and START, in any letter case, map to fixed temp file names; other paths go through
        ' getTempName.
        If sPath.ToUpper = "ROOT" Then
            sRet = sTempPath & "@ROOT.tmp"
        ElseIf sPath.ToUpper = "START" Then
            sRet = sTempPath & "Start.tmp"
        Else
            sRet = sTempPath & getTempName(sPath) & ".tmp"
        End If

        ' Only an existing temp file is overwritten with "refresh"; a missing one is not created.
        If File.Exists(sRet) Then
            File.WriteAllText(sRet, "refresh")
        End If
    End Sub

End Module
