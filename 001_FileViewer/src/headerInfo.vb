''' <summary>
''' The values of one page's hta:application header and style, in the order the pages pass them:
''' title, window size ("1024,768"), window state, background image, background colour, text
''' colour, icon, then the yes/no flags for the maximize button, selection and single instance.
''' </summary>
Public Class headerInfo
    Public Title As String
    Public Size As String
    Public State As String
    Public Image As String
    Public Color As String
    Public Text As String
    Public Favicon As String
    Public Maximize As String
    Public Selection As String
    Public SingleInstance As String

    Public Sub New(ByVal sTitle As String, ByVal sSize As String, ByVal sState As String, _
                   ByVal sImage As String, ByVal sColor As String, ByVal sText As String, _
                   ByVal sFavicon As String, ByVal sMaximize As String, _
                   ByVal sSelection As String, ByVal sSingleInstance As String)
        Title = sTitle
        Size = sSize
        State = sState
        Image = sImage
        Color = sColor
        Text = sText
        Favicon = sFavicon
        Maximize = sMaximize
        Selection = sSelection
        SingleInstance = sSingleInstance
    End Sub
End Class
