''' <summary>
''' The rules that the jobs rest on: which file is a TV show, when an encoder run succeeded, a
''' program's output however much it writes to standard error, the log's roll-over, the encoder
''' each format picks, the iTunes answer with no artwork, and the files that a scan leaves alone.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub MediaType_TellsTvEpisodesFromMovies()
        ' Init prepares the state that MediaType reads before filename is set.
        Init()
        ' A show name followed by a season and episode marker counts as TV in either letter case.
        For Each name As String In {"harbor.lights.s01e02.m4v", "Night.Shift.S10E11.mkv"}
            filename = name
            Assert.Equal(TVShow, MediaType())
        Next
        ' A bare marker with no show name, or a name with an IMDb id, reads as a movie.
        For Each name As String In {"the matrix 1999.m4v", "s01e02.m4v", "lantern road imdb[tt9100002].m4v"}
            filename = name
            Assert.Equal(Movie, MediaType())
        Next
    End Sub

    <Theory>
    <InlineData("ffmpeg", "video:1kB audio:1kB muxing overhead: 1%", True)>
    <InlineData("ffmpeg", "Conversion failed!", False)>
    <InlineData("handbrakecli", "Encode done!", True)>
    <InlineData("handbrakecli", "No title found.", False)>
    <InlineData("handbrakecli", "mp4 muxer: MP4ERROR writing", False)>
    <InlineData("handbrakecli", "Read Error on input", False)>
    <InlineData("handbrakecli", "sync: expecting 5000 video frames, sync: got 3500 frames", False)>
    <InlineData("handbrakecli", "sync: expecting 5000 video frames, sync: got 4500 frames", True)>
    Public Sub EncoderRun_SucceedsByTheRulesOfItsOutput(ByVal encoder As String, ByVal output As String, ByVal expected As Boolean)
        OnUi(Sub()
                 Dim program As String = Temp & "/" & encoder
                 ' The test script is linked under the encoder's name, so RunExternal applies the
                 ' success rules for that program name to the output the script echoes.
                 Run("ln", "-s " & Root & "/tests/ConverTag.Tests/encoder " & program)
                 fullfilename = Temp & "/video.mkv"
                 RunExternal(program, """" & output & """")
                 Assert.Equal(expected, success)
                 ' The program's output is logged beside the video as <video>.log.
                 Assert.Equal(output, File.ReadAllText(Temp & "/video.mkv.log"))
                 ' A failed run sends one notice; a successful one sends none. Of 5000 expected
                 ' frames, 3500 counts as failure and 4500 as success.
                 Assert.Equal(If(expected, 0, 1), Records("pushover").Length)
             End Sub)
    End Sub

    <Fact>
    Public Sub RunExternal_ReturnsTheOutputOfAProgramThatWritesMuchToStandardError()
        OnUi(Sub()
                 ' A program left waiting on a full error pipe is stopped by timeout after 10 s, with no output.
                 Assert.Equal("done" & vbLf, RunExternal("timeout", "10 sh -c ""head -c 200000 /dev/zero >&2; echo done"""))
             End Sub)
    End Sub

    <Fact>
    Public Sub WriteLog_RollsTheLogOverPastTwoMegabytes()
        ' Init runs first, and the log folder is created in case it is missing.
        Init()
        Directory.CreateDirectory(Path.GetDirectoryName(LogFile))
        ' 2000001 bytes is one past the 2,000,000 limit, so the next write must roll the log over.
        File.WriteAllText(LogFile, New String("x"c, 2000001))
        WriteLog("after roll-over")
        ' The rolled log is named from the month, day and year with no zero padding.
        Dim rolled As String = Work & "/tmp/logs/Convertag" & Now.Month & Now.Day & Now.Year & ".log"
        Assert.Equal(2000001, New FileInfo(rolled).Length)
        Assert.Contains("after roll-over", File.ReadAllText(LogFile))
        ' The new log holds only the entry written after the roll-over.
        Assert.True(New FileInfo(LogFile).Length < 1000)
    End Sub

    <Fact>
    Public Sub SetCmdLine_PicksTheEncoderForEachFormat()
        Init()
        ' MKV picks ffmpeg and copies the video stream as it is.
        SaveSetting("Convertag", "Encode", "Setting", "MKV")
        SetCmdLine()
        Assert.Equal(ProgramDir & "ffmpeg.exe", Handbrakev)
        Assert.Contains("-c:v copy", HBCmdLine)
        SaveSetting("Convertag", "Encode", "Setting", "M4V")
        SetCmdLine()
        ' M4V and M4V2 pick HandBrake with different presets. The command ends with -o so that the
        ' output path can be appended.
        Assert.StartsWith(ProgramDir & "Handbrakecli", Handbrakev)
        Assert.EndsWith(" --preset=""AppleTV"" -o ", HBCmdLine)
        SaveSetting("Convertag", "Encode", "Setting", "M4V2")
        SetCmdLine()
        Assert.EndsWith(" --preset=""AppleTV 3"" -o ", HBCmdLine)
    End Sub

    <Fact>
    Public Sub ItunesAnswer_WithNoArtworkReadsAsCount()
        ' With no results, the lookup for artwork returns "Count" rather than a URL.
        Assert.Equal("Count", FirstJsonValue("artworkUrl60", "{""resultCount"":0,""results"":[]}"))
        Assert.Equal("http://a1.example/60x60.jpg", FirstJsonValue("artworkUrl60", "{""resultCount"":1,""results"":[{""artworkUrl60"":""http://a1.example/60x60.jpg""}]}"))
        ' A Nothing answer parses to an empty result.
        Assert.Empty(ParseJson("poster_path", Nothing))
    End Sub

    <Fact>
    Public Sub ForceSearch_LeavesFilesInUseAndFixMkvAlone()
        OnUi(Sub()
                 MakeVideo(Watch & "the matrix 1999.m4v")
                 MakeVideo(Watch & "the matrix 1999 fix.mkv")
                 ' Holding the file with FileShare.None makes it count as in use, so the scan must
                 ' skip it.
                 Using held As New FileStream(Watch & "the matrix 1999.m4v", FileMode.Open, FileAccess.Read, FileShare.None)
                     Assert.True(FileInUse(Watch & "the matrix 1999.m4v"))
                     Click(Main().btnForceSearch)
                 End Using
                 Assert.False(FileInUse(Watch & "the matrix 1999.m4v"))
                 ' Nothing is filed: the held file is skipped and the "fix" mkv is left alone.
                 Assert.Empty(Directory.GetFiles(Dest))
                 Assert.Empty(Records("pushover"))
             End Sub)
    End Sub
End Class
