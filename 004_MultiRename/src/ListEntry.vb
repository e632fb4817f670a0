''' <summary>
''' One line of the file list: Display is the proposed name with its extension, Value the file's
''' current full path.
''' </summary>
Public Class ListEntry
    Public Property Display As String
    Public Property Value As String

    Public Sub New(ByVal sDisplay As String, ByVal sValue As String)
        Display = sDisplay
        Value = sValue
    End Sub
End Class
