Imports System.Threading

''' <summary>
''' One test for each of the program's jobs, run through the program's own buttons and events.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Runs AtomicParsley with -t, which prints each tag as a line such as "©nam" contains: ...,
    ''' and the tests match those lines. The path is quoted so that names with spaces stay one
    ''' argument.
    ''' </summary>
    Private Shared Function Tags(ByVal video As String) As String
        Return Run("AtomicParsley", """" & video & """ -t")
    End Function

    ''' <summary>
    ''' Launches the program as a separate mono process and waits up to 300 tries of 100 ms (30 s)
    ''' for "Application Started" to be logged. Callers own the returned process and must Kill it in
    ''' a Finally.
    ''' </summary>
    Private Shared Function StartProgram() As Process
        Init()
        ' The log length before launch is kept so that Substring reads only what this run writes;
        ' a line left by an earlier start cannot end the wait.
        Dim logged As Long = New FileInfo(LogFile).Length
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", ProgramDir & "ConverTag.exe") With {.UseShellExecute = False})
        For tries As Integer = 1 To 300
            ' The log is read afresh on each try.
            If File.ReadAllText(LogFile).Substring(CInt(logged)).Contains("Application Started") Then Exit For
            Thread.Sleep(100)
        Next
        ' Reached either by the match or after all 300 tries, so a program that never logs its
        ' start fails here rather than being returned.
        Assert.Contains("Application Started", File.ReadAllText(LogFile).Substring(CInt(logged)))
        Return program
    End Function

    <Fact>
    Public Sub Start_ShowsTheMainWindowAndLogsApplicationStarted()
        Dim program As Process = StartProgram()
        Try
            ' Still running one second after logging its start means the main window did not close
            ' or crash on the way up.
            Thread.Sleep(1000)
            Assert.False(program.HasExited)
        Finally
            ' Killed in Finally so that the separate process never outlives the test, even when
            ' the assertion fails.
            program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Start_AnswersWithNoWatchFolderAndTheNextStartReadsTheOnePickedInSettings()
        OnUi(Sub()
                 Try
                     ' An empty watch-folder setting is the case under test: the main window must
                     ' still come up enabled.
                     SaveSetting("Convertag", "Folders", "WatchFolder", "")
                     Main().Show()
                     Assert.True(Main().Enabled)

                     SettingsForm().Show()
                     ' The folder dialog opens at the current watch folder, where the user clicks OK.
                     watchfolder = Watch
                     ' Answer is armed before the Click because the dialog that the click opens
                     ' holds the call until it is answered.
                     Answer("OK")
                     Click(SettingsForm().btnWatchFolder)
                     ' Kept so that the second start can be compared with what the dialog left,
                     ' whatever that was.
                     Dim picked As String = watchfolder
                     Click(SettingsForm().btnOK)
                     Main().Close()

                     ' Dropping the default form instance and clearing watchfolder means the next
                     ' Main().Show() loads a new form, so the assertion passes only if that load
                     ' reads the saved folder back.
                     ConverTag.My.MyProject.Forms.frmMovie = Nothing
                     watchfolder = ""
                     Main().Show()
                     Assert.Equal(picked, watchfolder)
                     Main().Close()
                 Finally
                     ' Load hands the scan timer its handler: the started one is stopped and a fresh timer
                     ' keeps scans out of the other tests.
                     t.Stop()
                     t = New System.Windows.Forms.Timer()
                     ' The setting and the variable are put back to Watch for the tests that
                     ' follow, which all scan that folder.
                     SaveSetting("Convertag", "Folders", "WatchFolder", Watch)
                     watchfolder = Watch
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub Settings_RefuseTheWatchFolderAsDestinationOkAndApplyKeepTheXbmcFieldsAndCancelDropsThem()
        OnUi(Sub()
                 ' The main window is created first, because OK in settings re-enables it and
                 ' points its watcher, as the asserts below check.
                 Main()
                 SettingsForm().Show()
                 ' The destination dialog opens at the watch folder, where the user clicks OK; asked
                 ' again, the user picks the destination.
                 movetofolder = watchfolder
                 Dim first As System.Windows.Forms.Timer = Answer("OK"), second As System.Windows.Forms.Timer = Nothing
                 ' Once the first timer has stopped, it has answered, so the destination is
                 ' switched to Dest and a second answer is armed. The Is Nothing check keeps later
                 ' ticks from arming a third.
                 AddHandler first.Tick, Sub()
                                            If Not first.Enabled AndAlso second Is Nothing Then
                                                movetofolder = Dest
                                                second = Answer("OK")
                                            End If
                                        End Sub
                 Click(SettingsForm().btnDestFolder)
                 ' If the handler never ran, second is Nothing and this line throws, failing the
                 ' test as it should.
                 second.Stop()
                 Assert.Equal(Dest, movetofolder)
                 SettingsForm().tbXBMCIP.Text = "xbmc.test:8080"
                 SettingsForm().tbXBMCUser.Text = "viewer"
                 ' Apply and then OK must both leave the XBMC fields saved.
                 Click(SettingsForm().btnApply)
                 Click(SettingsForm().btnOK)
                 Assert.Equal("xbmc.test:8080", Saved().XBMCIP)
                 Assert.Equal("viewer", Saved().XBMCID)
                 Assert.True(Main().Enabled)
                 Assert.Equal(Watch, Main().FileSystemWatcher1.Path)

                 SettingsForm().Show()
                 ' Reopening settings must keep the destination picked above.
                 Assert.Equal(Dest, movetofolder)
                 SettingsForm().tbXBMCIP.Text = "elsewhere"
                 ' Cancel must discard the edited IP, leaving the value that was applied before.
                 Click(SettingsForm().btnCancel)
                 Assert.Equal("xbmc.test:8080", Saved().XBMCIP)
                 ' Cleared and saved so that later scans send no library update unless a test sets
                 ' an address itself.
                 Saved().XBMCIP = ""
                 Saved().XBMCID = ""
                 Saved().Save()
             End Sub)
    End Sub

    <Fact>
    Public Sub OpenByHand_TagsAndFilesTheChosenVideo()
        OnUi(Sub()
                 ' The dialog's file name is set first; answering "Open" accepts it as chosen.
                 Main().OpenFileDialog1.FileName = MakeVideo(Temp & "/the matrix 1999.m4v")
                 Answer("Open")
                 Click(Main().OpenToolStripButton)
                 ' Filed under the same name in Dest with the title found from "the matrix 1999".
                 Assert.Contains("""©nam"" contains: The Matrix", Tags(Dest & "/the matrix 1999.m4v"))
             End Sub)
    End Sub

    <Fact>
    Public Sub TvEpisode_IsFoundTaggedFiledAndXbmcToldToUpdate()
        OnUi(Sub()
                 ' SetCmdLine must follow SaveSetting, since it builds the encoder command from
                 ' that setting.
                 SaveSetting("Convertag", "Encode", "Setting", "M4V2")
                 SetCmdLine()
                 ' Set in memory just for this scan, and cleared before the asserts so that a
                 ' failure cannot leave it on.
                 Saved().XBMCIP = "xbmc.test:8080"
                 MakeVideo(Watch & "harbor.lights.s01e02.m4v")
                 ' The forced scan runs within the click, so its results can be checked straight
                 ' after.
                 Click(Main().btnForceSearch)
                 Saved().XBMCIP = ""
                 Dim found As String = Tags(Dest & "/harbor.lights.s01e02.m4v")
                 Assert.Contains("""©nam"" contains: Salt Marks", found)
                 Assert.Contains("""tvsh"" contains: Harbor Lights", found)
                 Assert.Contains("""tvsn"" contains: 1", found)
                 Assert.Contains("""tves"" contains: 2", found)
                 Assert.Contains("""covr"" contains: 1 piece of artwork", found)
                 ' Filing moves the source out of the watch folder.
                 Assert.False(File.Exists(Watch & "harbor.lights.s01e02.m4v"))
                 Assert.Contains("Converted Harbor Lights Season 1 Episode 2 - Salt Marks", Records("pushover"))
                 ' Library update request, with the parentheses of its built-in command
                 ' percent-encoded.
                 Assert.Contains("xbmc.test:8080/xbmcCmds/xbmcHttp/?parameter=XBMC.updatelibrary%28video%29&command=ExecBuiltIn", Records("xbmc"))
                 Assert.Contains("XBMC update sent succesfully.", File.ReadAllText(LogFile))
             End Sub)
    End Sub

    <Fact>
    Public Sub TvEpisode_InDebugModeIsFiledAnUnknownShowMarkedFailedAndAFailedMoveKeepsTheTaggedFile()
        OnUi(Sub()
                 ' Reset in Finally so that debug mode cannot leak into other tests if the scan
                 ' throws.
                 DebugMode = True
                 Try
                     MakeVideo(Watch & "harbor.lights.s01e01.m4v")
                     Click(Main().btnForceSearch)
                 Finally
                     DebugMode = False
                 End Try
                 Assert.Contains("""©nam"" contains: Low Tide", Tags(Dest & "/harbor.lights.s01e01.m4v"))
                 ' A show that cannot be found is renamed with a .failed suffix, which enables
                 ' Retry.
                 MakeVideo(Watch & "unknown.show.s01e01.m4v")
                 Click(Main().btnForceSearch)
                 Assert.True(File.Exists(Watch & "unknown.show.s01e01.m4v.failed"))
                 Assert.True(Main().btnRetry.Enabled)
                 ' A directory taking the destination file's name makes the move fail. The tagged
                 ' file must then stay in the watch folder, where its tags are checked.
                 Directory.CreateDirectory(Dest & "/harbor.lights.s01e03.m4v")
                 MakeVideo(Watch & "harbor.lights.s01e03.m4v")
                 Click(Main().btnForceSearch)
                 Assert.Contains("""©nam"" contains: Foghorn", Tags(Watch & "harbor.lights.s01e03.m4v"))
             End Sub)
    End Sub

    <Fact>
    Public Sub TvEpisode_MkvIsConvertedWithItsSubtitlesAndTheSeriesTakenFromTvshowNfo()
        OnUi(Sub()
                 SaveSetting("Convertag", "Encode", "Setting", "MKV")
                 SetCmdLine()
                 ' The show folder holds tvshow.nfo with a series id, and the episode sits in a
                 ' season subfolder below it.
                 Directory.CreateDirectory(Watch & "porters/season 1")
                 File.WriteAllText(Watch & "porters/tvshow.nfo", "<tvshow><id>80002</id></tvshow>")
                 ' An mpeg4 source forces a re-encode, which the h264 check below proves.
                 MakeVideo(Watch & "porters/season 1/porters.s01e02.mkv", codec:="mpeg4")
                 ' An .srt with the video's base name, holding one half-second cue.
                 File.WriteAllText(Watch & "porters/season 1/porters.s01e02.srt", "1" & vbLf & "00:00:00,000 --> 00:00:00,500" & vbLf & "Hello" & vbLf)
                 Click(Main().btnForceSearch)
                 ' Filed flat in Dest with an .m4v extension, whatever folder it came from.
                 Dim filed As String = Dest & "/porters.s01e02.m4v"
                 Assert.Contains("""©nam"" contains: The Lift", Tags(filed))
                 ' ffprobe prints one codec name per stream; mov_text shows that the subtitle was
                 ' muxed in as an MP4 text track.
                 Dim streams As String = Run("ffprobe", "-v error -show_entries stream=codec_name -of csv=p=0 """ & filed & """")
                 Assert.Contains("h264", streams)
                 Assert.Contains("mov_text", streams)
                 Assert.False(File.Exists(Watch & "porters/season 1/porters.s01e02.mkv"))
             End Sub)
    End Sub

    <Fact>
    Public Sub Movie_ByTitleAndYearByImdbIdByTitleAloneAndUnknownAreFiledInDebugMode()
        OnUi(Sub()
                 SaveSetting("Convertag", "Encode", "Setting", "M4V2")
                 SetCmdLine()
                 ' Covers title and year, an IMDb id in brackets, title alone, a film without a US
                 ' rating and an unknown film. The names are in ordinal order, matching the order
                 ' of the notices asserted at the end.
                 Dim videos As String() = {"lantern road 1987.m4v", "lantern road imdb[tt9100002].m4v", "lantern road.m4v", "the quiet orchard 2011.m4v", "unheard of film 2001.m4v"}
                 DebugMode = True
                 Try
                     For Each video As String In videos
                         MakeVideo(Watch & video)
                     Next
                     For Each video As String In videos
                         ' Each video must have left the watch folder by the time its own click
                         ' returns.
                         Click(Main().btnForceSearch)
                         Assert.False(File.Exists(Watch & video))
                     Next
                 Finally
                     DebugMode = False
                 End Try
                 Dim byYear As String = Tags(Dest & "/lantern road 1987.m4v")
                 Assert.Contains("""©day"" contains: 1987-10-16", byYear)
                 Assert.Contains("""©gen"" contains: Drama", byYear)
                 ' The cast is found as a <string> element in the tag output.
                 Assert.Contains("<string>Harlan Pike</string>", byYear)
                 Assert.Contains("""covr"" contains: 1 piece of artwork", byYear)
                 ' The IMDb id resolves to a different film than the title search does, shown by
                 ' the later release date.
                 Assert.Contains("""©day"" contains: 2015-05-22", Tags(Dest & "/lantern road imdb[tt9100002].m4v"))
                 ' Title alone settles on the same film as title plus year.
                 Assert.Contains("""©day"" contains: 1987-10-16", Tags(Dest & "/lantern road.m4v"))
                 ' The film before it has a US rating; this one has none.
                 Assert.DoesNotContain("iTunEXTC", Tags(Dest & "/the quiet orchard 2011.m4v"))
                 ' An unknown film is still filed, untagged, and its notice uses the file name.
                 Assert.DoesNotContain("©nam", Tags(Dest & "/unheard of film 2001.m4v"))
                 Assert.Equal({"Converted Lantern Road", "Converted Lantern Road", "Converted Lantern Road", "Converted The Quiet Orchard", "Converted unheard of film 2001.m4v"}, Records("pushover"))
             End Sub)
    End Sub

    <Fact>
    Public Sub BrowseMatches_ShowsTheSelectedOverviewDateAndArtwork()
        OnUi(Sub()
                 ' Details are held in arrays by list position, and only index 1 is filled.
                 overview(1) = "A remake set on a coastal highway."
                 released(1) = "2015-05-22"
                 graphicurl(1) = "http://image.tmdb.org/t/p/original/m910002poster.jpg"
                 Main().lbMovies.Items.AddRange({"Lantern Road", "Lantern Road"})
                 ' Both entries have the same title, so the details shown must come from the
                 ' selected index, not from the text.
                 Main().lbMovies.SelectedIndex = 1
                 Assert.Equal("A remake set on a coastal highway.", Main().rtbOverview.Text)
                 Assert.Equal("2015-05-22", Main().lblDate.Text)
                 ' An image here means the poster URL at index 1 was fetched and loaded.
                 Assert.NotNull(Main().pbartwork.Image)
             End Sub)
    End Sub

    <Fact>
    Public Sub ForceSearch_ConvertsAVideoTsFolderAsADvdMovie()
        OnUi(Sub()
                 SaveSetting("Convertag", "Encode", "Setting", "M4V2")
                 SetCmdLine()
                 Dim mpeg As String = Temp & "/dvd.mpg"
                 ' Makes a 12-second NTSC DVD-ready MPEG from a test pattern and a tone.
                 Run("ffmpeg", "-v error -f lavfi -i testsrc=size=720x480:rate=30000/1001 -f lavfi -i sine -t 12 -target ntsc-dvd -aspect 4:3 " & mpeg)
                 ' dvdauthor takes its default video format from VIDEO_FORMAT.
                 Environment.SetEnvironmentVariable("VIDEO_FORMAT", "NTSC")
                 ' The first call adds the title; the -T call writes the table of contents that
                 ' completes VIDEO_TS.
                 Run("dvdauthor", "-o " & Temp & "/dvd -t " & mpeg)
                 Run("dvdauthor", "-o " & Temp & "/dvd -T")
                 ' Folder and file names are copied in lower case, and the folder name carries the
                 ' title and year used for the filed name.
                 Directory.CreateDirectory(Watch & "the paper kite 2008/video_ts")
                 For Each part As String In Directory.GetFiles(Temp & "/dvd/VIDEO_TS")
                     File.Copy(part, Watch & "the paper kite 2008/video_ts/" & LCase(Path.GetFileName(part)))
                 Next
                 Click(Main().btnForceSearch)
                 Dim filed As String = Dest & "/the paper kite 2008.m4v"
                 Assert.Contains("h264", Run("ffprobe", "-v error -show_entries stream=codec_name -of csv=p=0 """ & filed & """"))
                 Assert.Contains("""©nam"" contains: The Paper Kite", Tags(filed))
                 ' A converted DVD folder is left with a DONE subfolder instead of being removed.
                 Assert.True(Directory.Exists(Watch & "the paper kite 2008/DONE"))
             End Sub)
    End Sub

    <Fact>
    Public Sub WatchFolder_AVideoCreatedWhileRunningIsTagged()
        SaveSetting("Convertag", "Encode", "Setting", "M4V2")
        Dim program As Process = StartProgram()
        Try
            ' The video is made in Temp and then moved in, so the watcher is not handed a file
            ' that is still being written.
            File.Move(MakeVideo(Temp & "/x.mkv"), Watch & "harbor.lights.s02e01.mkv")
            For tries As Integer = 1 To 600
                ' Waits up to 600 tries of 100 ms (60 s), until the output exists and the source
                ' is gone.
                If File.Exists(Dest & "/harbor.lights.s02e01.m4v") AndAlso Not File.Exists(Watch & "harbor.lights.s02e01.mkv") Then Exit For
                Thread.Sleep(100)
            Next
            Assert.Contains("""©nam"" contains: New Moorings", Tags(Dest & "/harbor.lights.s02e01.m4v"))
        Finally
            program.Kill()
            ' The separate process is killed and its output deleted so that neither carries into
            ' other tests.
            File.Delete(Dest & "/harbor.lights.s02e01.m4v")
        End Try
    End Sub

    <Fact>
    Public Sub RetryFails_RenamesFailedFilesBack()
        OnUi(Sub()
                 File.WriteAllText(Watch & "the matrix 1999.m4v.failed", "x")
                 ' Called directly, since the .failed file was made after any scan had run.
                 checkforfailed()
                 Assert.True(Main().btnRetry.Enabled)
                 Click(Main().btnRetry)
                 Assert.True(File.Exists(Watch & "the matrix 1999.m4v"))
                 Assert.False(File.Exists(Watch & "the matrix 1999.m4v.failed"))
                 ' Once every failed file has been renamed back, Retry is disabled again.
                 Assert.False(Main().btnRetry.Enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub ViewLog_OpensTheLogInTheTextViewer()
        OnUi(Sub()
                 ' Makes sure the log file exists and has content to open.
                 WriteLog("view me")
                 Click(Main().btnViewLog)
                 Dim viewer As Process = Nothing
                 Dim command As String = ""
                 ' The viewer is named before its arguments are in place, so both are waited for.
                 For tries As Integer = 1 To 100
                     viewer = Running("xedit")
                     ' /proc/<pid>/cmdline holds the arguments separated by NUL bytes, so Contains
                     ' still finds the whole log path.
                     If viewer IsNot Nothing Then command = File.ReadAllText("/proc/" & viewer.Id & "/cmdline")
                     If command.Contains(LogFile) Then Exit For
                     Thread.Sleep(100)
                 Next
                 Assert.Contains(LogFile, command)
                 viewer.Kill()
             End Sub)
    End Sub

    <Fact>
    Public Sub Cancel_StopsTheEncoderAndMarksTheVideoFailed()
        OnUi(Sub()
                 SaveSetting("Convertag", "Encode", "Setting", "M4V2")
                 SetCmdLine()
                 ' A 60-second 720p mpeg4 source keeps the encoder busy long enough to be
                 ' cancelled.
                 Run("ffmpeg", "-v error -f lavfi -i testsrc=size=1280x720:rate=25 -t 60 -c:v mpeg4 """ & Watch & "harbor.lights.s01e03.mkv""")
                 Dim clicker As New System.Windows.Forms.Timer With {.Interval = 500}
                 ' A WinForms timer ticks on the UI thread, so it fires only while the forced
                 ' search pumps messages during the encode. It stops itself before clicking so
                 ' that Cancel is pressed once.
                 AddHandler clicker.Tick, Sub()
                                              If Running("HandBrakeCLI") IsNot Nothing Then
                                                  clicker.Stop()
                                                  Click(Main().btnCancel)
                                              End If
                                          End Sub
                 clicker.Start()
                 Dim started As Date = Now
                 Click(Main().btnForceSearch)
                 ' Finishing in under 30 s shows that the encode was stopped rather than run
                 ' through.
                 Assert.True((Now - started).TotalSeconds < 30)
                 Assert.True(File.Exists(Watch & "harbor.lights.s01e03.mkv.failed"))
                 ' A cancelled encode files nothing.
                 Assert.Empty(Directory.GetFiles(Dest))
             End Sub)
    End Sub

    <Fact>
    Public Sub CheckDvd_SaysWhenTheServicesCannotBeReached()
        OnUi(Sub()
                 ' Every web request is sent to an unreachable proxy, so the check cannot reach
                 ' its services.
                 Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:9")
                 Try
                     Click(Main().tbCheckDVD)
                 Finally
                     ' The test proxy is restored in Finally whatever the click does.
                     Net.WebRequest.DefaultWebProxy = New Net.WebProxy(ProxyUrl)
                 End Try
                 Assert.Equal("Internet Connection is not available at this time.", Main().rtbOverview.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub CheckForUpdates_AsksOnlyWhenTheSitePublishesANewerVersion()
        OnUi(Sub()
                 Dim seen As New List(Of String)
                 ' Records the title of each dialog answered and declines it with Cancel.
                 Dim answering As System.Windows.Forms.Timer = Answer("Cancel", seen)
                 Click(Main().chkupdates)
                 Assert.Empty(seen)
                 ' The catalog is raised to a higher version, then lowered back in Finally so that
                 ' later checks see the original.
                 File.WriteAllText(CatalogFile, File.ReadAllText(CatalogFile).Replace("<update version=""1.0.0.0""", "<update version=""9.0.0.0"""))
                 Try
                     Click(Main().chkupdates)
                 Finally
                     File.WriteAllText(CatalogFile, File.ReadAllText(CatalogFile).Replace("<update version=""9.0.0.0""", "<update version=""1.0.0.0"""))
                     answering.Stop()
                 End Try
                 Assert.Equal({"Update Available"}, seen)
                 ' One request is recorded per click, asked or not.
                 Assert.Equal(2, Records("update").Length)
             End Sub)
    End Sub

    <Fact>
    Public Sub About_DisablesTheMainWindowUntilItCloses()
        OnUi(Sub()
                 Click(Main().ToolStripButton1)
                 Assert.False(Main().Enabled)
                 Assert.True(AboutForm().Visible)
                 Click(AboutForm().btnOK)
                 Assert.True(Main().Enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub Quit_KillsARunningEncoder()
        OnUi(Sub()
                 ' A named pipe blocks whoever opens it for reading until a writer comes, so the
                 ' encoder started on it never finishes by itself.
                 Run("mkfifo", Temp & "/never")
                 Dim encoder As Process = Process.Start(New ProcessStartInfo(ProgramDir & "Handbrakecli.exe", "-i " & Temp & "/never -o " & Temp & "/x.m4v") With {.UseShellExecute = False, .RedirectStandardError = True})
                 Thread.Sleep(500)
                 ' Reading Handle forces the main window to be created before Quit is clicked.
                 Assert.NotEqual(IntPtr.Zero, Main().Handle)
                 Click(Main().btnQuit)
                 ' Quit must end the encoder within 10 s.
                 Assert.True(encoder.WaitForExit(10000))
             End Sub)
    End Sub

    <Fact>
    Public Sub LowSpace_SendsOneNoticeADay()
        OnUi(Sub()
                 Dim small As String = Work & "/small"
                 Directory.CreateDirectory(small)
                 ' A 64 MB ext4 image, loop-mounted, gives a destination with under 1 GB free;
                 ' mount needs the rights to do so.
                 Run("truncate", "-s 64M " & Temp & "/small.img")
                 Run("mkfs.ext4", "-q -F " & Temp & "/small.img")
                 Run("mount", "-o loop " & Temp & "/small.img " & small)
                 movetofolder = small
                 ' The last notice is dated yesterday, so the first check is due and the second,
                 ' on the same day, must send nothing.
                 Saved().LastSent = Today.AddDays(-1)
                 Try
                     CheckSpace()
                     CheckSpace()
                 Finally
                     movetofolder = Dest
                     ' The destination is restored and the image unmounted even if a check throws.
                     Run("umount", small)
                 End Try
                 ' The free space of the 64 MB filesystem, under 1 GB, is reported as 0gb, and
                 ' only once.
                 Assert.Equal({Environment.MachineName & " has only 0gb of free space on their server."}, Records("pushover"))
             End Sub)
    End Sub
End Class
