Imports Microsoft.Win32

Partial Module main


    ''' <summary>
    ''' The literal """" is one double-quote character, so g &amp; path &amp; g turns C:\My
    ''' Music\a.mp3 into "C:\My Music\a.mp3", which keeps a path with spaces together as one
    ''' argument.
    ''' </summary>
    Private g As String = """" 'global Quoter ""

    Private sSong As String
    Private sAlbum As String
    Private sArtist As String
    Private sFolderTitle As String

    ''' <summary>
    ''' Keeps only the file name of the assembly location, e.g. C:\Tools\main.exe gives main.exe.
    ''' </summary>
    Private sMyName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location) 'Eigener EXE-Name
    Private sMyPath As String = System.AppDomain.CurrentDomain.BaseDirectory 'Eigener Verzeichnisname
    ''' <summary>
    ''' One Process instance is created when the module initializes and stays in this field unless
    ''' code assigns a new one.
    ''' </summary>
    Private VlcProcess As New Diagnostics.Process 'Wird fuer den Play-Start benoetigt

#Region "Konfiguration"
    'Konfigurierbare Variablen die per MAIN.Ini gefuellt werden
    Private sHtaArgs As String = ";;;cDATA"

    Private sStandardOrdner As String = ""

    Private sVlcPlayer As String = "C:\Programme\VideoLAN\VLC\vlc.exe"

    Private sFolderFileListFile As String = "" 'Tempfile(*.VIE) fuer FileList-Anzeige
    Private sTempPath As String = "" 'Temporaeres Verzeichnis
    Private sCurrentSearch As String = "" 'Searchpattern fuer html-Anzeige

    Private sCommandParam As String = "suche"

    Private sFolderBackgroundImage As String = "no" 'Pro Ordner konfigurierbar
    Private sFolderTextColor As String = "black" 'Pro Ordner konfigurierbar
    Private sFolderBackGroundColor As String = "white" 'Pro Ordner konfigurierbar

    Private bFolderIndexDir As Boolean = False
    Private bFolderIndexFile As Boolean = False
    Private bFolderShowImages As Boolean = True
    Private bFolderHideDirUp As Boolean = False
    Private bFolderPlay As Boolean = False
    Private bFolderPlayRandom As Boolean = False
    Private bFolderProtected As Boolean = False

#End Region

#Region "Globale Programmvariable"
    Private bCloseWindow As Boolean = True
    Private bFolderError As Boolean = False
    Private sCurrentTempFile As String = "" 'Ergaben sich aus FolderZip oder FolderUnzip (*.tmp) Funktion

    Private nScrollTop As Long = 0 'Scroll Pos (Fenster Rand) fuer Auto-Scrolling auf Favoriten z.B.
    Private nZeileTop As Long = 0 'Scroll Pos (Hoehenmass) fuer Auto-Scrolling auf Favoriten z.B.

    Private sImageStar As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconTop As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconExplore As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconPlay As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconLink As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconShow As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconNote As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconLnk As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconLuft As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconUp As String = "" 'Icons alle erst mit main.ini konfigurierbar...
    Private sIconDir As String = "" 'Icons alle erst mit main.ini konfigurierbar...

#End Region

#Region "Startup und Shutdown Code"
    Private bStart As Boolean = True 'Beim ersten Start dieses MainForms = True

#End Region




End Module
