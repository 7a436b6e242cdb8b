' Drives a media conversion and tagging workflow from one form. On load it hooks global exception
' handlers, picks the encoder executable, and reads the watch, destination and temporary folders
' from saved settings, prompting until the missing ones are chosen. It then starts a one-minute
' timer that calls ShowFolders and a daily timer that checks for updates. External tools run on
' BackgroundWorker1: DoWork starts the process, captures its output, and judges encoder success
' from the error text. It then reports a result through ReportProgress, and ProgressChanged stores
' that result in returnvalue.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Thread
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports WatTmdb
Imports WatTmdb.V3

Public Class frmMovie
    Private Sub lbMovies_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbMovies.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, so this guard keeps the parallel overview,
        ' released and graphicurl arrays from being indexed with -1.
        If lbMovies.SelectedIndex >= 0 Then
            rtbOverview.Text = overview(lbMovies.SelectedIndex)
            lblDate.Text = released(lbMovies.SelectedIndex)
            LoadWebImageToPictureBox(pbartwork, (graphicurl(lbMovies.SelectedIndex)))
        End If

    End Sub

    Public Sub btnWriteTags_Click(sender As Object, e As EventArgs) Handles btnWriteTags.Click
        ' Tags are written before ClearVariables runs, so the current file's data is used first
        ' and then reset for the next file.
        Verified()
        ClearVariables()
    End Sub

    Private Sub frmMovie_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Form1_Closing(sender, e)
    End Sub

    Private Sub frmMovie_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf MYExHandler
        AddHandler Application.ThreadException, AddressOf MYThreadHandler

        ClearVariables()
        SetCmdLine()
        ' 3600000 ms is one hour, so this gives 86,400,000 ms, one day, which still fits in an
        ' Integer.
        updatetimer.Interval = (3600000 * 24)
        updatetimer.Start()
        AddHandler updatetimer.Tick, AddressOf chkupdates_Click
        lblDate.Text = Nothing
        WriteLog("Application Started")
        ' An empty value means no executable was chosen. The trailing space lets arguments be
        ' appended directly to the path.
        If Handbrakev = "" Then
            If is64bit = True Then
                Handbrakev = Currentdir & "Handbrakecli64.exe "
            Else
                Handbrakev = Currentdir & "Handbrakecli.exe "
            End If
        End If
        watchfolder = GetSetting("Convertag", "Folders", "WatchFolder")
        movetofolder = GetSetting("Convertag", "Folders", "Moveto")
        ' Assigned only when a folder is saved, because FileSystemWatcher rejects an empty Path.
        If watchfolder <> "" Then FileSystemWatcher1.Path = watchfolder
        AddHandler FileSystemWatcher1.Created, AddressOf newfile

        watcher.Path = "c:\"
        watcher.NotifyFilter = IO.NotifyFilters.FileName
        watcher.IncludeSubdirectories = True

        ' Repeats while the destination is empty or equals the watch folder. Cancelling the dialog
        ' leaves movetofolder unchanged, so the prompt returns. For example, with both settings
        ' empty the first pass always prompts.
        Do While movetofolder = "" Or movetofolder = watchfolder
            msgbox("You have not chosen a folder for your videos to be placed after conversion and tagging.  Please select it now. (Cannot be the same as the watch folder)", , "Select Destination Folder")
            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SaveSetting("Convertag", "Folders", "Moveto", FolderBrowserDialog1.SelectedPath)

                movetofolder = FolderBrowserDialog1.SelectedPath
            End If

        Loop
        movetofolder = GetSetting("Convertag", "Folders", "Moveto")

        ' The condition reads the saved setting rather than the variable, so the loop ends only
        ' once a choice has been saved.
        Do While GetSetting("Convertag", "Folders", "tempfolder") = ""

            msgbox("You have not chosen a temporary work folder.  Please select it now. (Cannot be the same as the watch folder)", , "Select Temporary Work Folder")

            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SaveSetting("Convertag", "Folders", "tempfolder", FolderBrowserDialog1.SelectedPath)

                tempfolder = FolderBrowserDialog1.SelectedPath
            End If

        Loop

        tempfolder = GetSetting("Convertag", "Folders", "tempfolder")

        ' 60000 ms is one minute between ShowFolders refreshes.
        t.Interval = 60000
        AddHandler t.Tick, AddressOf ShowFolders
        t.Start()

        checkforfailed()

    End Sub

    ''' <summary>
    ''' Has no Handles clause and runs only through frmMovie_FormClosing. It kills leftover child
    ''' processes by name so they don't outlive the form.
    ''' </summary>
    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ClearVariables()
        frmPleaseWait.kill("handbrakecli")
        frmPleaseWait.kill("atomicparsley")
    End Sub


    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Close()


    End Sub

    Private Sub OpenToolStripButton_Click(sender As Object, e As EventArgs) Handles OpenToolStripButton.Click
        ' Both timers are paused so that a folder scan or update check cannot fire while OpenFile
        ' is working. They restart afterwards.
        t.Stop()
        updatetimer.Stop()
        OpenFile()

        t.Start()
        updatetimer.Start()
    End Sub

    Private Sub FileSystemWatcher1_Created(sender As Object, e As FileSystemEventArgs)
        ' InStr returns 0 when there is no match, and upper-casing both sides makes the test
        ' case-insensitive. For example, with movetofolder "D:\Out", the path "d:\out\a.mp4"
        ' matches at 1 and is skipped, so moved output is not processed again.
        If InStr(UCase(e.FullPath), UCase(CStr(movetofolder))) = 0 Then
            fullfilename = e.FullPath
            ' Keeps the text after the first backslash. "sub\a.mkv" gives "a.mkv", and a name
            ' without a backslash gives a start of 1, so the whole name is kept.
            filename = Mid(e.Name, InStr(e.Name, "\") + 1, Len(e.Name))
            If MediaType() = TVShow Then
                tagtvShow()
            Else
                tagmovie()
            End If
            FileSystemWatcher1.EnableRaisingEvents = True
        End If
    End Sub

    Private Sub tbCheckDVD_Click(sender As Object, e As EventArgs) Handles tbCheckDVD.Click
        ' And evaluates both checks, so both hosts must respond before the optical drive is
        ' checked.
        If (IsConnectionAvailable("http://api.dvdxml.com/") And IsConnectionAvailable("http://api.themoviedb.org")) Then
            CheckOptical()
        Else
            rtbOverview.Text = "Internet Connection is not available at this time."
        End If


    End Sub

    Private Sub SetDestinationFolderToolStripMenuItem_Click(sender As Object, e As EventArgs)


    End Sub

    Private Sub btnViewLog_Click(sender As Object, e As EventArgs) Handles btnViewLog.Click
        ' The quotes keep a log path containing spaces together as one argument.
        Shell("notepad.exe " & ControlChars.Quote & sLogFile & ControlChars.Quote, AppWinStyle.NormalFocus)

    End Sub

    Private Sub chkupdates_Click(sender As Object, e As EventArgs) Handles chkupdates.Click
        InstallUpdateSyncWithInfo()

    End Sub


    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' Disabling the form blocks input here while the about box is open.
        Me.Enabled = False
        frmAboutBox.Show()
    End Sub

    Private Sub btnRetry_Click(sender As Object, e As EventArgs) Handles btnRetry.Click
        ResetFails()
    End Sub

    Public Sub btnForceSearch_Click(sender As Object, e As EventArgs) Handles btnForceSearch.Click
        ' Tagging is disabled and the folders are scanned immediately rather than waiting for the
        ' next timer tick.
        btnWriteTags.Enabled = False
        ShowFolders()
    End Sub

    Private Sub tbnSettings_Click(sender As Object, e As EventArgs) Handles tbnSettings.Click
        t.Stop()
        updatetimer.Stop()
        Me.Enabled = False
        frmSettings.Show()

    End Sub

    Private Sub Watch_Click(sender As Object, e As EventArgs)


    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Do a time-consuming operation on a second thread.
        Dim myreturn
        ' e.Argument is late-bound and must expose filename and arguments members.
        WriteLog(ControlChars.Quote & e.Argument.filename & ControlChars.Quote & " " & e.Argument.arguments)
        Dim psi As New ProcessStartInfo

        psi.UseShellExecute = False
        psi.FileName = e.Argument.filename
        psi.Arguments = e.Argument.arguments
        psi.RedirectStandardError = True
        psi.CreateNoWindow = True


        Dim p As New Process()
        ' Tools other than the three encoders also get standard output redirected and read, and
        ' that text becomes returnvalue. The encoders get only standard error, at AboveNormal
        ' priority.
        If InStr(LCase(e.Argument.filename), "handbrakecli") = 0 And InStr(LCase(e.Argument.filename), "ffmpeg") = 0 And InStr(LCase(e.Argument.filename), "ffprobe") = 0 Then
            psi.RedirectStandardOutput = True
            Dim stdOutput As Task(Of String)
            p.StartInfo = psi
            p.Start()
            p.PriorityClass = ProcessPriorityClass.Normal
            ' Read while standard error is read below, so that neither pipe fills and stalls the child.
            stdOutput = p.StandardOutput.ReadToEndAsync()
            myreturn = stdOutput
        Else
            p.StartInfo = psi
            p.Start()
            p.PriorityClass = ProcessPriorityClass.AboveNormal
        End If
        Dim stdError
        ' Blocks until the child closes standard error, which usually happens when it exits.
        stdError = p.StandardError.ReadToEnd

        If InStr(LCase(p.StartInfo.FileName), "handbrakecli") <> 0 Or InStr(LCase(p.StartInfo.FileName), "ffmpeg") <> 0 Then
            ' And binds tighter than Or. So the run fails on ffmpeg output lacking "muxing", or on
            ' any of "mp4error", "No title found." or "read error".
            If InStr(LCase(p.StartInfo.FileName), "ffmpeg") <> 0 And InStr(LCase(stdError), "muxing") = 0 Or InStr(LCase(stdError), "mp4error") <> 0 Or InStr(stdError, "No title found.") <> 0 Or InStr(LCase(stdError), "read error") <> 0 Then
                success = False
            Else
                success = True
            End If

            If dvd = True Then
                ' For DVD jobs the log is named after MovieName in the log folder. Otherwise it
                ' sits beside the source file.
                System.IO.File.WriteAllText(sLogPath & MovieName & ".log", stdError)
            Else
                System.IO.File.WriteAllText(fullfilename & ".log", stdError)
            End If


            Try
                Dim syncov
                Dim syncov2
                ' If the expected sync value exceeds the received one by more than 1000, the run
                ' fails. For example, 5000 expected and 3000 received differ by 2000, which fails.
                ' A value that CInt cannot convert throws, and the check is skipped, leaving
                ' success as it was.
                syncov = ReadData("sync: expecting", stdError)
                syncov2 = ReadData("sync: got", stdError)
                syncov = CInt(syncov)
                syncov2 = CInt(syncov2)
                If syncov - syncov2 > 1000 Then
                    success = False
                End If
            Catch ex As Exception
            End Try

            If success = False Then
                pushover(filename & " failed to encode. Here is the log file:" & vbCrLf & vbCrLf & stdError)
            End If
        Else
            ' Result waits for the asynchronous read to finish. For encoder runs returnvalue is
            ' left unchanged.
            returnvalue = myreturn.Result
        End If
        ' Waiting comes after the streams are drained, so the child cannot stall on a full pipe.
        p.WaitForExit()
        p.Close()
        ' Hands returnvalue to ProgressChanged, which runs on the UI thread and stores it again.
        BackgroundWorker1.ReportProgress(1, returnvalue)
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        returnvalue = e.UserState.ToString
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Both encoder executable names are killed, since either may be running.
        cancelled = True
        frmPleaseWait.kill("HandBrakeCLI64")
        frmPleaseWait.kill("HandBrakeCLI")
        frmPleaseWait.kill("atomicparsley")
        frmPleaseWait.kill("ffmpeg")
    End Sub

    Private Sub frmMovie_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate

    End Sub

    ''' <summary>
    ''' Notifies, shows and logs the message, then restarts the application rather than continuing
    ''' after the failure.
    ''' </summary>
    Private Sub MYExHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = e.ExceptionObject
        pushover("MyHandler caught : " & ex.Message & vbCrLf & filename)
        MsgBox(ex.Message)
        WriteLog(ex.Message)
        Application.Restart()
    End Sub

    Private Sub MYThreadHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        ' Reports the stack trace rather than the message, along with the file being processed.
        pushover("MyHandler caught : " & e.Exception.StackTrace & vbCrLf & filename)
        MsgBox(e.Exception.StackTrace)
        WriteLog(e.Exception.StackTrace)
        Application.Restart()
    End Sub
End Class
