' Declares the program-wide shared state that other code reads and writes directly: folder paths,
' per-result metadata arrays, logging settings, timers, and a file system watcher with its queue.
' Most values are late-bound Object, so their type depends on what gets assigned. It also declares
' a Win32 free-disk-space import and the constants and layouts needed to read volume arrival and
' removal broadcasts.
Option Explicit On
Option Infer Off

Imports System.IO

Module Globals
    Public movetofolder, tempfolder, workingfolder, watchfolder, Guests(), Directors(), Writers(), convertfirst, showname, driveletter, foldername, _
    filename, fullfilename, cancelled As Object
    ''' <summary>
    ''' A bound of (100) gives each array 101 slots, indexed 0 through 100.
    ''' </summary>
    Public overview(100), mname(100), id(100), longoverview(100), released(100), rating(100), graphicurl(100) As Object
    Public Currentdir As Object = Application.StartupPath & "\"
    Public TVOverview, EpisodeName, TVGraphicURL, MovieName, regex, match, banner As Object
    Public outputfile, dvd, dvdfolder, genre As Object
    Public is64bit As Object = Environment.Is64BitOperatingSystem
    Public Const MaxLogSize = 2000000
    Public iLogSize As Long
    Friend watcher As New System.IO.FileSystemWatcher
    Friend queuelist As New Queue
    Public MOVIEAPIKEY As Object = "YOUR_TMDB_API_KEY"
    Public TVPoster As Object = True
    Public DebugMode As Object = False
    Public sLogPath As Object = (System.Environment.GetEnvironmentVariable("TEMP") & "\logs\Convertag")
    ''' <summary>
    ''' The log file sits beside the folder rather than inside it: with TEMP as C:\Temp this gives
    ''' C:\Temp\logs\Convertag.log.
    ''' </summary>
    Public sLogFile As Object = sLogPath & ".log"
    Public allFiles As New System.Collections.ArrayList
    Public failedfiles As New System.Collections.ArrayList
    ''' <summary>
    ''' This binds to the ANSI export, so the path is marshalled as ANSI. The three byte counts come
    ''' back through the ByRef Long arguments.
    ''' </summary>
    Public Declare Function GetDiskFreeSpaceEx Lib "kernel32" Alias "GetDiskFreeSpaceExA" (ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailableToCaller As Long, ByRef lpTotalNumberOfBytes As Long, ByRef lpTotalNumberOfFreeBytes As Long) As Long
    Public season As Object = Nothing
    Public AirDate As Object = Nothing
    Public Extension As Object = Nothing
    Public GuestStars As Object = Nothing
    Public Director As Object = Nothing
    Public Writer As Object = Nothing
    Public Actor As Object = Nothing
    Public nodelist As System.Xml.XmlNodeList
    Public success As Object = True
    Public longdesc, seriesname, episodexml, series, Episode As Object
    Public t As New Timer
    Public updatetimer As New Timer
    Public HBCmdLine As Object
    ''' <summary>
    ''' The leading space lets this string be appended directly after other arguments.
    ''' </summary>
    Public DefaultHBCmdline As String = " --subtitle scan --subtitle-burn --main-feature --native-language eng --native-dub"
    Public Handbrakev As Object
    Public myMusic As Object = Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
    Public returnvalue As String

    Public Const DBTF_MEDIA As UInteger = &H1
    Public Const DBT_DEVICEARRIVAL As UInteger = &H8000
    Public Const DBT_DEVICEREMOVECOMPLETE As UInteger = &H8004
    ''' <summary>
    ''' These values match the Win32 device-broadcast constants, so incoming message codes can be
    ''' compared to them directly.
    ''' </summary>
    Public Const DBT_DEVTYP_VOLUME As UInteger = &H2

    Public Structure DEV_BROADCAST_HDR
        Public dbch_size As Integer
        Public dbch_devicetype As Integer
        Public dbch_reserved As Integer
    End Structure
    Public Const TVShow As Integer = 1
    Public Const Movie As Integer = 0

    ''' <summary>
    ''' In dbcv_unitmask, bit n stands for drive letter n, so &amp;H8 (bit 3) means D:.
    ''' </summary>
    Public Structure DEV_BROADCAST_VOLUME
        Public dbcv_size As Integer
        Public dbcv_devicetype As Integer
        Public dbcv_reserved As Integer
        Public dbcv_unitmask As Integer
        Public dbcv_flags As Int16
    End Structure
End Module
