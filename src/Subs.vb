Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.Xml
Imports System.Deployment.Application
Imports WatTmdb.V3

Module Subs


    ''' <summary>
    ''' Lets the user pick a single .m4v file and stores its full path and bare name in the module's
    ''' shared state. It then hands off to TV or movie tagging. filename must be set before
    ''' MediaType is called, because MediaType reads it to decide the branch.
    ''' </summary>
    Public Sub openfile()
        frmMovie.OpenFileDialog1.Filter = "Videos (*.m4v)|*.m4v"
        If frmMovie.OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            fullfilename = frmMovie.OpenFileDialog1.FileName
            filename = frmMovie.OpenFileDialog1.SafeFileName
            If MediaType() = TVShow Then
                tagtvShow()
            Else
                tagmovie()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks a ClickOnce deployment for a newer version and installs it. An app that is not
    ''' network deployed skips every step. Download and deployment errors are shown in a message box
    ''' and end the check. Nothing is thrown to the caller.
    ''' </summary>
    Public Sub InstallUpdateSyncWithInfo()
        Dim info As UpdateCheckInfo = Nothing

        If (ApplicationDeployment.IsNetworkDeployed) Then
            Dim ad As ApplicationDeployment = ApplicationDeployment.CurrentDeployment

            Try
                info = ad.CheckForDetailedUpdate()

            Catch dde As DeploymentDownloadException
                MessageBox.Show("The new version of the application cannot be downloaded at this time. " & Chr(10) & Chr(10) &
                                  "Please check your network connection, or try again later. Error: " & dde.Message)
                Return

            Catch ioe As InvalidOperationException
                MessageBox.Show("This application cannot be updated. It is likely not a ClickOnce application. Error: " & ioe.Message)
                Return

            End Try

            ' info is never Nothing here, because both catch blocks return before this point.
            If info.UpdateAvailable Then

                Dim doUpdate As Boolean = True

                ' An optional update asks the user first, and anything but OK cancels it. A
                ' required update installs without asking.
                If Not info.IsUpdateRequired Then
                    Dim dr As DialogResult = MessageBox.Show("An update is available. Would you like to update the application now?", "Update Available", MessageBoxButtons.OKCancel)
                    If Not (DialogResult.OK = dr) Then
                        doUpdate = False
                    End If
                Else

                End If

                If doUpdate Then
                    Try
                        ' Update downloads and installs the new version before the restart. A
                        ' download failure lands in the catch below, which leaves the running
                        ' version in place.
                        ad.Update()
                        WriteLog("Application has been updated to version " & info.AvailableVersion.ToString & ". Restarting application.")
                        System.Windows.Forms.Application.Restart()

                    Catch dde As DeploymentDownloadException
                        MessageBox.Show("Cannot install the latest version of the application. " &
                        Chr(10) & Chr(10) & "Please check your network connection, or try again later.")

                        Return
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tags one TV episode end to end. It locks the UI and parses show, season and episode from
    ''' filename. It maps the show name through nameresolve.txt and finds a thetvdb series id from
    ''' tvshow.nfo or a name search. It then loads series and episode XML, builds an iTunMOVI plist
    ''' of guests, directors and writers, and picks artwork. Non-m4v sources are converted first.
    ''' The file is then tagged, moved to movetofolder and the source removed. Every path ends in
    ''' ClearVariables, which restores the UI and the watcher.
    ''' </summary>
    Public Sub tagtvShow()

        ' Buttons and the watcher stay off while this episode runs, so no second file starts
        ' part-way through. ClearVariables turns them back on.
        frmMovie.btnQuit.Enabled = False
        frmMovie.btnRetry.Enabled = False
        frmMovie.btnViewLog.Enabled = False
        frmMovie.btnWriteTags.Enabled = False
        frmMovie.btnForceSearch.Enabled = False
        frmMovie.btnCancel.Enabled = True
        frmMovie.btnCancel.Visible = True
        frmMovie.ToolStrip1.Enabled = False
        frmMovie.FileSystemWatcher1.EnableRaisingEvents = False

        Dim season
        Dim Episode

        showname = filename
        ' Only these three containers are converted. The output path is the source path with every
        ' occurrence of the extension text replaced by .m4v, e.g. c:\tv\show.s01e02.mkv becomes
        ' c:\tv\show.s01e02.m4v.
        If Extension = ".mkv" Or Extension = ".avi" Or Extension = ".ts" Then
            convertfirst = True
            outputfile = Replace(fullfilename, Extension, ".m4v")
        Else
            outputfile = fullfilename
        End If

        ' Drops the extension by length and upper-cases the rest, e.g. show.s01e02.mkv becomes
        ' SHOW.S01E02.
        showname = showname.Substring(0, Len(showname) - Len(Extension))
        showname = UCase(showname)

        Dim myXMLDoc As XmlDocument
        Dim apikey, seriesname, seriesid, xmlurl, episodexml, firstaired, episodeid As Object
        Dim seriesfolder, genrexml, contentxml, networkxml, overviewxml As Object

        myXMLDoc = New XmlDocument
        apikey = "YOUR_TVDB_API_KEY" 'API Key from thetvdb.com

        ' Takes the grandparent folder of the output file, e.g. d:\tv\Show\Season 1\x.m4v gives
        ' d:\tv\Show. That is where tvshow.nfo is looked for.
        seriesfolder = System.IO.Directory.GetParent(System.IO.Directory.GetParent(outputfile).ToString).ToString
        frmMovie.Refresh()
        genrexml = ""
        ' The greedy first group takes everything up to the last ".S..E.." mark. For
        ' the.office.s02e05.hdtv.mkv this gives show the.office, season 02 and episode 05. Leading
        ' zeros are trimmed below, so these become 2 and 5.
        Dim pattern As Regex = New Regex("(.*)(?:\.)[Ss]([0-9]*)[Ee]([0-9]*)")
        Dim match As Match = pattern.Match(filename)
        Dim show = match.Groups(1).Value

        season = match.Groups(2).Value.ToString.TrimStart("0"c)
        ' A season made only of zeros, or one missing, becomes "0" so the URLs below still have a
        ' season segment. Episode gets no such default.
        If season = "" Then season = "0"

        Episode = match.Groups(3).Value.ToString.TrimStart("0"c)

        ' ".and." becomes a space, "&" is dropped and the remaining dots become spaces. So
        ' law.and.order becomes "law order" and the.office becomes "the office".
        show = Replace(show, ".and.", " ")
        show = Replace(show, "&", "")
        show = Replace(show, ".", " ")

        Dim parser As Microsoft.VisualBasic.FileIO.TextFieldParser
        ' Each row of nameresolve.txt is tab separated. The first field is the text to find and
        ' the last non-empty field replaces it. The find text is matched against the upper-cased
        ' show name, so it must be written in upper case. A match also leaves the whole name
        ' upper-cased. Rows that fail to parse are skipped by the empty catch.
        parser = My.Computer.FileSystem.OpenTextFieldParser("C:\PROGRAMDATA\Convertag\nameresolve.txt")
        Dim currentRow As String()
        parser.TextFieldType = FileIO.FieldType.Delimited
        parser.Delimiters = New String() {vbTab}
        While Not parser.EndOfData
            Try
                currentRow = parser.ReadFields()

                Dim BadName = ""
                Dim GoodName = ""

                For Each currentField As String In currentRow
                    If BadName = "" Then
                        BadName = currentField
                    Else
                        GoodName = currentField
                    End If
                Next

                If InStr(UCase(show), BadName) Then
                    show = Replace(UCase(show), BadName, GoodName)
                End If
            Catch ex As Exception

            End Try

        End While
        parser.Close()

        ' A tvshow.nfo in the series folder wins: the first <id> element in it is the series id,
        ' and no name search runs.
        If File.Exists(seriesfolder & "\tvshow.nfo") Then
            WriteLog((seriesfolder & "\tvhsow.nfo file found"))
            myXMLDoc.Load(seriesfolder & "\tvshow.nfo")
            seriesID = myXMLDoc.GetElementsByTagName("id").Item(0).InnerText
            WriteLog("Series ID: " & seriesID)
        Else
            WriteLog((seriesfolder & "\tvhsow.nfo file found"))
            myXMLDoc.Load("http://www.thetvdb.com/api/GetSeries.php?seriesname=" & show)
            ' With no <seriesid> element the null-conditional leaves seriesID as Nothing. The
            ' checks that follow treat Nothing the same as an empty id.
            seriesID = myXMLDoc.GetElementsByTagName("seriesid").Item(0)?.InnerText
            WriteLog("Series ID: " & seriesID)
            If seriesID = "" Then

                Dim myNodeList As XmlNodeList
                ' Fallback search: if several Series nodes carry exactly the show name, the last
                ' one's SeriesID wins.
                myNodeList = myXMLDoc.SelectNodes("Series[SeriesName=""" & show & """]")
                Dim myNode As XmlNode

                For Each myNode In myNodeList

                    seriesID = myNode.SelectSingleNode("SeriesID").InnerText
                Next
            End If
        End If
        ' With no series found, the source is renamed with a .failed suffix. The scanners'
        ' extension filter then never picks it up again, and checkforfailed turns on Retry so the
        ' user can restore it later.
        If seriesID = "" Then
            WriteLog("No series found for " & show & ". Renaming " & fullfilename & " to " & fullfilename + ".failed")
            File.Move(fullfilename, fullfilename + ".failed")
            checkforfailed()
            t.Start()
            ClearVariables()
            Exit Sub
        End If

        ' The log line masks the API key. The request below carries the real one.
        WriteLog("Http://www.thetvdb.com/api/" & "***" & "/series/" & seriesID & "/en.xml")
        myXMLDoc.Load("Http://www.thetvdb.com/api/" & apikey & "/series/" & seriesID & "/en.xml")
        Dim myNodeList3 As XmlNodeList
        Dim myNode3 As XmlNode
        ' Genre, rating, network, name and actors come from the series record. If several Series
        ' nodes arrive, the last one's values stand.
        myNodeList3 = myXMLDoc.SelectNodes("Data/Series")


        For Each myNode3 In myNodeList3
            genrexml = myNode3.SelectSingleNode("Genre").InnerText
            contentxml = myNode3.SelectSingleNode("ContentRating").InnerText
            networkxml = myNode3.SelectSingleNode("Network").InnerText
            seriesname = myNode3.SelectSingleNode("SeriesName").InnerText
            Actor = myNode3.SelectSingleNode("Actors").InnerText

        Next

        ' thetvdb sends genres as "|Drama|Comedy|". The leading bar is dropped, giving
        ' "Drama|Comedy|", and the text is cut before the next bar at position 6, leaving "Drama".
        ' Only the first genre is kept.
        If genrexml <> "" Then
            genrexml = Right(genrexml, Len(genrexml) - 1)
            genrexml = genrexml.substring(0, InStr(genrexml, "|") - 1)
        End If
        ' Actors arrive as "|A|B|". Dropping the first character leaves "A|B|", the bar-ended form
        ' the guest splitter below expects.
        If Actor <> "" Then Actor = Actor.Substring(1, Len(Actor) - 1)

        ' If the episode request fails, the error is swallowed and the series document stays
        ' loaded. The episode loop below then reads from that document instead.
        Try

            WriteLog("Http://www.thetvdb.com/api/" & "***" & "/series/" & seriesID & "/default/" & season & "/" & Episode)
            myXMLDoc.Load("Http://www.thetvdb.com/api/" & apikey & "/series/" & seriesID & "/default/" & season & "/" & Episode)
        Catch ex As Exception

        End Try
        Dim myNodeList2 As XmlNodeList
        Dim myNode2 As XmlNode
        myNodeList2 = myXMLDoc.SelectNodes("Data/Episode")

        For Each myNode2 In myNodeList2
            TVOverview = myNode2.SelectSingleNode("Overview").InnerText
            EpisodeName = myNode2.SelectSingleNode("EpisodeName").InnerText
            firstaired = myNode2.SelectSingleNode("FirstAired").InnerText
            GuestStars = myNode2.SelectSingleNode("GuestStars").InnerText
            Director = myNode2.SelectSingleNode("Director").InnerText
            Writer = myNode2.SelectSingleNode("Writer").InnerText
            episodeid = myNode2.SelectSingleNode("id").InnerText

        Next

        Dim XML As String
        XML = "<?xml version='1.0' encoding='UTF-8'?><!DOCTYPE plist PUBLIC '-//Apple Computer//DTD PLIST 1.0//EN' 'http://www.apple.com/DTDs/PropertyList-1.0.dtd'><plist version=""1.0""><dict>"

        ' Guests and series actors are joined into one bar-separated list, and a leading bar left
        ' by an empty guest field is removed. Each loop pass takes the text before the first bar
        ' and cuts it off. For guests "" and actors "A|B|" the list becomes "A|B|", then pass one
        ' gives A, then pass two gives B, and the loop stops at "".
        GuestStars = GuestStars + "|" + Actor
        If GuestStars <> "" Then
            If GuestStars.IndexOf("|") = 0 Then GuestStars = GuestStars.substring(1, Len(GuestStars) - 1)

            Dim guest As Object = 0
            Do
                ' Guests grows by one slot per name. ReDim Preserve keeps the names already
                ' stored.
                ReDim Preserve Guests(guest)
                Guests(guest) = GuestStars.substring(0, GuestStars.IndexOf("|"))
                GuestStars = GuestStars.substring(InStr(GuestStars, "|"), Len(GuestStars) - Len(Guests(guest)) - 1)
                guest += 1
            Loop While GuestStars.IndexOf("|") > 0

            XML = XML & "<key>cast</key><array>"
            For Each guestname As Object In Guests
                XML = XML & ("<dict><key>name</key><string>" & guestname & "</string></dict>")
            Next

            XML = XML & "</array>"
        End If

        If Director <> "" Then

            ' Same split as the guests, except that a last piece with no bar is taken whole.
            ' "D1|D2|" gives D1 and then D2, and a plain "Jane" gives the single entry Jane.
            If Director.IndexOf("|") = 0 Then Director = Director.substring(1, Len(Director) - 1)

            Dim directorcount As Object = 0
            Do
                ReDim Preserve Directors(directorcount)
                If InStr(Director, "|") = 0 Then
                    Directors(directorcount) = Director
                Else
                    Directors(directorcount) = Director.substring(0, Director.IndexOf("|"))
                    Director = Director.substring(InStr(Director, "|"), Len(Director) - Len(Directors(directorcount)) - 1)
                End If
                directorcount += 1
            Loop While Director.IndexOf("|") > 0

            XML = XML & "<key>directors</key><array>"
            For Each directorname As Object In Directors
                XML = XML & ("<dict><key>name</key><string>" & directorname & "</string></dict>")
            Next
            XML = XML & "</array>"

        End If

        If Writer <> "" Then

            ' Writers are split exactly like directors and land in the screenwriters array of the
            ' plist.
            If Writer.IndexOf("|") = 0 Then Writer = Writer.substring(1, Len(Writer) - 1)

            Dim writercount As Object = 0
            Do
                ReDim Preserve Writers(writercount)
                If InStr(Writer, "|") = 0 Then
                    Writers(writercount) = Writer
                Else
                    Writers(writercount) = Writer.substring(0, Writer.IndexOf("|"))
                    Writer = Writer.substring(InStr(Writer, "|"), Len(Writer) - Len(Writers(writercount)) - 1)
                End If
                writercount += 1
            Loop While Writer.IndexOf("|") > 0

            XML = XML & "<key>screenwriters</key><array>"
            For Each writername As Object In Writers
                XML = XML & ("<dict><key>name</key><string>" & writername & "</string></dict>")
            Next
            XML = XML & "</array>"
        End If

        XML = XML & "</dict></plist>"

        overviewxml = TVOverview

        ' The short description is cut to at most 255 characters, ending at the last full stop
        ' inside that window. If the first 255 characters hold no full stop, the plain first 255
        ' characters are used. The full text is kept in overviewxml for the long description.
        TVOverview = Left(Left(overviewxml, 255), InStrRev(Left(overviewxml, 255), ".", -1))
        If TVOverview = "" Then TVOverview = Left(overviewxml, 255)


        ' Season artwork is tried first from the iTunes search, keeping only the first season
        ' found. Its 60x60 thumbnail address is rewritten once to the 600x600 size.
        Dim result As String = JSONRequest("http://ax.itunes.apple.com/WebObjects/MZStoreServices.woa/wa/wsSearch?term=" & show & " " & season & "&entity=tvSeason&limit=1")
        Dim poster = FirstJsonValue("artworkUrl60", result)
        poster = Replace(poster, "60x60", "600x600", 1)

        ' The iTunes art is used only when the search found something and its artist name equals
        ' the show name, compared case-insensitively after one " - " is removed. Otherwise the
        ' first thetvdb banner for this season is used. With no banner at all TVPoster is cleared,
        ' so tagging runs without --artwork.
        If poster = "Count" Or LCase(FirstJsonValue("artistName", result)) <> LCase(Replace(show, " - ", "", 1)) Then
            myXMLDoc.Load("Http://www.thetvdb.com/api/" & apikey & "/series/" & seriesID & "/banners.xml")
            Dim myNodeList4 = myXMLDoc.SelectNodes("Banners/Banner[Season=" & season & "]")
            For Each myNode4 As XmlNode In myNodeList4
                banner = myNode4.SelectSingleNode("BannerPath").InnerText
                Exit For
            Next
            TVGraphicURL = "http://www.thetvdb.com/banners/" & banner
            If banner = "" Then TVPoster = False

        Else
            TVGraphicURL = poster
        End If


        ' From here banner names the local artwork file, built as Currentdir + series id + season
        ' + ".jpg". Any old copy is deleted first so a stale file cannot pass the size check.
        banner = Currentdir & seriesID & season & ".jpg"
        If File.Exists(banner) Then File.Delete(banner)
        RunExternal((Currentdir & "wget.exe"), (QuoteArg(TVGraphicURL) & " -O " & QuoteArg(banner)))

        Dim fi As New FileInfo(banner)
        ' A download under 600 bytes counts as failed. In that case the series' first poster is
        ' tried in its place, and a second small file leaves banner empty.
        If fi.Length < 600 Then
            TVGraphicURL = "http://www.thetvdb.com/banners/posters/" & seriesID & "-1.jpg"
            banner = Currentdir & seriesID & season & ".jpg"
            If File.Exists(banner) Then File.Delete(banner)
            RunExternal((Currentdir & "wget.exe "), (QuoteArg(TVGraphicURL) & " -O " & QuoteArg(banner)))
            fi = New FileInfo(banner)
            If fi.Length < 600 Then banner = ""
        End If

        ' The preview loads straight from the artwork URL, not from the downloaded local file.
        LoadWebImageToPictureBox(frmMovie.pbartwork, TVGraphicURL)
        frmMovie.rtbOverview.Text = TVOverview
        frmMovie.lblDate.Text = firstaired

        frmMovie.lbMovies.Items.Add(seriesname & " - Season " & season & ", Episode " & Episode)


        If convertfirst = True Then

            WriteLog("Converting " & fullfilename)
            pushover("Converting " & fullfilename)
            Dim proc1 As New Process
            ' ffprobe writes its stream description to standard error, which is read to the end.
            ' ReadToEnd returns only once the probe has closed that stream.
            Dim start1 As New ProcessStartInfo((Currentdir & "ffprobe.exe"), (" -i " & Chr(34) & fullfilename & Chr(34)))
            start1.UseShellExecute = False
            start1.RedirectStandardError = True
            proc1.StartInfo = start1

            proc1.Start()
            Dim cmdOutput As String
            Using sr As StreamReader = proc1.StandardError
                cmdOutput = sr.ReadToEnd()

            End Using

            Dim convertcmdline As Object = HBCmdLine
            ' Unless the probe reports h264 or x264 video, the stream-copy option is swapped for
            ' an x264 encode. Only the MKV setting's command line contains "-c:v copy", so with
            ' the other settings this replace changes nothing.
            If InStr(cmdOutput, "Video: h264", CompareMethod.Text) = 0 And InStr(cmdOutput, "Video: x264", CompareMethod.Text) = 0 Then convertcmdline = Replace(HBCmdLine, "-c:v copy", "-c:v libx264", 1, -1, CompareMethod.Text)

            ' A subtitle file with the same base name and a .srt extension is added as a second
            ' input. It is then mapped and stored as mov_text subtitles.
            If File.Exists(Replace(fullfilename, Extension, ".srt")) Then
                RunExternal(Handbrakev, " -i " & Chr(34) & fullfilename & Chr(34) & " -i " & Chr(34) & Replace(fullfilename, Extension, ".srt") & Chr(34) & convertcmdline & " -map 1 -c:s mov_text " & Chr(34) & outputfile & Chr(34))
            Else
                RunExternal(Handbrakev, (" -i " & Chr(34) & fullfilename & Chr(34) & convertcmdline & " " & Chr(34) & outputfile & Chr(34)))
            End If

            ' success and cancelled are set outside this method during the encode, and reset by
            ' ClearVariables. On failure the partial output is deleted and the source renamed with
            ' a .failed suffix. An older .failed file is removed first, because File.Move will not
            ' overwrite an existing file.
            If cancelled <> True And success = True Then
                WriteLog("Deleting " & fullfilename & ".")
            Else
                WriteLog("Deleting " & outputfile & ".")
                File.Delete(outputfile)
                WriteLog("Renaming " & fullfilename & " to " & fullfilename + ".failed")
                Try
                    If File.Exists(fullfilename + ".failed") Then File.Delete(fullfilename + ".failed")
                    File.Move(fullfilename, fullfilename + ".failed")
                Catch ex As Exception
                    WriteLog("Unable to mark as failed. " & ex.ToString)
                End Try
            End If

        End If

        ' Tagging also runs for files that needed no conversion, because ClearVariables leaves
        ' success True and cancelled unset.
        If cancelled <> True And success = True Then
            WriteLog("")
            Dim metadatafile
            metadatafile = "metadata.txt"
            ' Writetxt appends, so each line is added to metadata.txt in the current directory.
            Writetxt(metadatafile, ";FFMETADATA1")
            Writetxt(metadatafile, "show=" & seriesname)
            Writetxt(metadatafile, "media_type=10")
            Writetxt(metadatafile, "title=" & EpisodeName)
            Writetxt(metadatafile, "episode+sort=" & Episode)
            Writetxt(metadatafile, "season_number=" & season)
            Writetxt(metadatafile, "disc=" & season)
            Writetxt(metadatafile, "track=" & Episode)
            Writetxt(metadatafile, "description=" & TVOverview)
            Writetxt(metadatafile, "synopsis=" & overviewxml)
            Writetxt(metadatafile, "date=" & firstaired)
            Writetxt(metadatafile, "genre=" & genrexml)
            Writetxt(metadatafile, "network=" & networkxml)
            Writetxt(metadatafile, "\")
            ' The two calls differ only in the --artwork option. It is passed only while TVPoster
            ' is set.
            If TVPoster = True Then
                RunExternal(Currentdir & "atomicparsley.exe ", QuoteArg(outputfile) & " --hdvideo true" & " --TVShowName " & QuoteArg(seriesname) & " --stik " & """" & "TV Show" & """" & " --rDNSatom " & QuoteArg(XML) & " name=iTunMOVI domain=com.apple.iTunes --title " & QuoteArg(EpisodeName) & " --TVEpisodeNum " & Episode & " --TVSeasonNum " & season & " --disk " & """" & season & """" & " --tracknum " & Episode & " --description " & QuoteArg(TVOverview) & " -W --artwork " & QuoteArg(banner) & " --TVNetwork " & QuoteArg(networkxml) & " --year " & QuoteArg(firstaired) & " --genre " & QuoteArg(genrexml) & " --longdesc " & QuoteArg(overviewxml) & " -I " & QuoteArg(episodeid) & " --contentRating " & QuoteArg(contentxml))
            Else
                RunExternal(Currentdir & "atomicparsley.exe ", QuoteArg(outputfile) & " --hdvideo true" & " --TVShowName " & QuoteArg(seriesname) & " --stik " & """" & "TV Show" & """" & " --rDNSatom " & QuoteArg(XML) & " name=iTunMOVI domain=com.apple.iTunes --title " & QuoteArg(EpisodeName) & " --TVEpisodeNum " & Episode & " --TVSeasonNum " & season & " --disk " & """" & season & """" & " --tracknum " & Episode & " --description " & QuoteArg(TVOverview) & " --TVNetwork " & QuoteArg(networkxml) & " --year " & QuoteArg(firstaired) & " --genre " & QuoteArg(genrexml) & " --longdesc " & QuoteArg(overviewxml) & " -W -I " & QuoteArg(episodeid) & " --contentRating " & QuoteArg(contentxml))
            End If

            ' Calls the module's own sleep, which blocks the UI thread for five seconds before the
            ' file is moved.
            Sleep(5000)

            WriteLog(vbCrLf & "Tagged as:" & vbCrLf & "Show: " & seriesname & vbCrLf & "Season: " & season & vbCrLf & "Episode Name: " & EpisodeName & vbCrLf & "Overview: " & TVOverview & vbCrLf & "Long Description: " & overviewxml & vbCrLf & "Artwork: " & TVGraphicURL & vbCrLf & "Rating: " & contentxml)
            WriteLog("Moving " & outputfile & " to " & movetofolder & ".")

            Try
                ' The move overwrites a file of the same name in movetofolder. If the move fails,
                ' it is logged and the tagged file stays where it is.
                My.Computer.FileSystem.MoveFile(CType(outputfile, String), Path.Combine(CType(movetofolder, String), Path.GetFileName(CType(outputfile, String))), True)
            Catch ex As Exception
                WriteLog("Unable to move " & outputfile & ". " & ex.Message)
            End Try
            pushover("Converted " & seriesname & " Season " & season & " Episode " & Episode & " - " & EpisodeName)
            UpdateXBMC()

            If convertfirst <> True Then
                ' The source is the tagged file itself: it was moved, or stays here when the move failed.
            ElseIf DebugMode <> True Then

                WriteLog("Deleting" & fullfilename & ".")
                ' In normal mode the converted-from source is deleted. In debug mode it is kept,
                ' renamed with a .done suffix, so the scanners no longer match it.
                File.Delete(fullfilename)
                WriteLog("Creating dummy file " & fullfilename & ".")
            Else
                File.Move(fullfilename, fullfilename + ".done")
                WriteLog("Creating dummy file " & fullfilename & ".")
            End If

        Else
            WriteLog("Encoding failed, or was cancelled by the user.")
            checkforfailed()
        End If

        ' Clears every .xml and .jpg in Currentdir, including the artwork downloaded above.
        For Each foundFile As String In Directory.GetFiles(Currentdir, "*.xml")
            WriteLog("Deleting " & foundFile & ".")
            System.IO.File.Delete(foundFile)
        Next
        For Each foundFile As String In Directory.GetFiles(Currentdir, "*.jpg")
            WriteLog("Deleting " & foundFile & ".")
            System.IO.File.Delete(foundFile)
        Next

        t.Start()
        ClearVariables()
    End Sub

    ''' <summary>
    ''' Finds TMDb candidates for one movie file, either by an imdb[...] id in the name or by a
    ''' title-and-year search that falls back to a plain search. It fills up to six entries in the
    ''' shared result arrays and shows them in the list. It then selects the first entry and calls
    ''' Verified, which converts, tags and moves. With no candidate, Verified still runs to convert
    ''' and move the file untagged.
    ''' </summary>
    Public Sub tagmovie()
        frmMovie.lbMovies.Items.Clear()
        frmMovie.rtbOverview.Clear()
        frmMovie.pbartwork.Image = Nothing
        frmMovie.FileSystemWatcher1.EnableRaisingEvents = False
        Dim fileext As Object = LCase(IO.Path.GetExtension(fullfilename))

        ' Replace removes every occurrence of the extension text, leaving the title as MovieName.
        ' An empty title stops here.
        MovieName = Replace(filename, fileext, "")
        If MovieName = "" Then Exit Sub

        ' A file that will be converted gets the .m4v name it will have as output. A disc gets its
        ' output name in the temporary working folder.
        If fileext = ".mkv" Or fileext = ".avi" Or fileext = ".ts" Then
            convertfirst = True
            filename = Replace(filename, fileext, "")
            filename = filename + ".m4v"
        ElseIf dvd = True Then
            convertfirst = True
            workingfolder = tempfolder + "\"
            filename = filename + ".m4v"
        End If

        Dim chosenArray As New ArrayList

        Dim result As String
        Dim i As Object = 0

        Dim tmdb As Object = New Tmdb(MOVIEAPIKEY)

        ' An id embedded in the name is used directly. For "Film imdb[tt0123456]" the text from
        ' "imdb[" up to "]" yields tt0123456, and that single movie becomes the only candidate.
        If InStr(MovieName, "imdb[") Then
            Dim imdbid = Mid(MovieName, InStr(MovieName, "imdb["))
            imdbid = Replace(imdbid, "imdb[", "")
            imdbid = Left(imdbid, imdbid.IndexOf("]"))
            result = JSONRequest("http://api.themoviedb.org/3/movie/" & imdbid & "?api_key=" & MOVIEAPIKEY & "&LANGUAGE=EN")


            Dim movieinfo = tmdb.getmoviebyimdb(imdbid)

            overview(0) = movieinfo.Overview
            mname(0) = movieinfo.title
            released(0) = movieinfo.release_date

            id(0) = movieinfo.id
            frmMovie.lbMovies.Items.Add(mname(0))
            graphicurl(0) = "http://image.tmdb.org/t/p/original" & movieinfo.poster_path
            i = 1
        Else
            ' The name is expected to end in a four-digit year. "Heat 1995" is searched as title
            ' "Heat " with year=1995 appended.
            Dim searchresult As Object = tmdb.searchmovie(Mid(MovieName, 1, Len(MovieName) - 4) & "&year=" & Mid(MovieName, Len(MovieName) - 3, 4), 1)

            i = 0
            Dim count As Object = 0
            count = searchresult.results.Count
            Dim matches As Object = searchresult.results

            ' With no hits, or for a disc labelled DVD VIDEO, the whole name is searched without a
            ' year. Those results are parsed into clsMovie items, which expose the same field
            ' names read below.
            If count = 0 Or MovieName = "DVD VIDEO" Then
                If MovieName = "" Then Exit Sub
                filename = MovieName + ".m4v"
                result = JSONRequest("http://api.themoviedb.org/3/search/movie?api_key=" & MOVIEAPIKEY & "&query=" & MovieName & "&language=en")
                chosenArray = ParseMovieResults(result)
                count = chosenArray.Count
                matches = chosenArray

            End If

            ' At most six candidates are taken, since the loop exits after index 5. Each one costs
            ' a further details request for its overview. After the loop, i is 0 only when there
            ' were no candidates.
            For i = 0 To count - 1
                mname(i) = matches(i).original_title
                released(i) = matches(i).release_date
                id(i) = matches(i).ID
                Dim movieinfo = tmdb.getmovieinfo(id(i))
                overview(i) = movieinfo.overview


                frmMovie.lbMovies.Items.Add(mname(i))
                Try
                    ' A candidate without a poster path is ignored here, and its slot keeps
                    ' whatever graphicurl already held.
                    graphicurl(i) = "http://image.tmdb.org/t/p/original" & matches(i).poster_path
                Catch ex As Exception

                End Try
                If i = 5 Then Exit For
            Next
        End If

        ' The poster will be saved under the movie name as a .jpg in the current directory.
        banner = MovieName + ".jpg"

        ' Without a candidate the list is empty, so Verified sees no selection. It then converts
        ' and moves the file but writes no tags.
        If i = 0 Then
            filename = MovieName + ".m4v"
            filename = CheckAndClean(filename)
            Verified()
            ClearVariables()
            Exit Sub
        End If

        ' The first candidate is chosen automatically. The user is not asked to pick one.
        frmMovie.lbMovies.SelectedIndex = 0
        Verified()


        ClearVariables()

    End Sub

    ''' <summary>
    ''' Removes the characters Windows forbids in file names, except the backslash, which stays
    ''' because paths pass through here too. For example "Alien: Covenant?.m4v" becomes "Alien
    ''' Covenant.m4v".
    ''' </summary>
    Private Function CheckAndClean(StringToCheck As String) As String
        Dim sWebchar As String = "/,:,*,?,"",<,>,|"
        Dim WebArray() As String = Split(sWebchar, ",")
        Dim sWeb As String
        Dim lLoop As Integer
        sWeb = StringToCheck

        For lLoop = 0 To WebArray.Length - 1
            sWeb = Replace(sWeb, WebArray(lLoop), "")
        Next lLoop

        Return sWeb

    End Function

    ''' <summary>
    ''' Quotes one argument by the Microsoft C runtime rules for parsing a command line. Backslashes
    ''' count as literal unless they come before a quote or the closing quote. There they are
    ''' doubled, and an inner quote gets one extra backslash. So a"b becomes "a\"b", C:\dir\ becomes
    ''' "C:\dir\\", and Nothing becomes "".
    ''' </summary>
    Private Function QuoteArg(ByVal value As Object) As String
        Dim text As String = If(value Is Nothing, "", value.ToString())
        Dim sb As New System.Text.StringBuilder()
        Dim backslashes As Integer = 0
        sb.Append(""""c)
        For Each c As Char In text
            If c = "\"c Then
                backslashes += 1
            ElseIf c = """"c Then
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(c)
                backslashes = 0
            Else
                sb.Append("\"c, backslashes)
                sb.Append(c)
                backslashes = 0
            End If
        Next
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Converts, tags and moves the movie chosen in lbMovies, using the shared arrays that tagmovie
    ''' filled. With a selection it first fetches details, US rating, cast and crew from TMDb,
    ''' builds the iTunMOVI plist and downloads the poster to banner. Without one it only converts
    ''' and moves. Success or failure decides between moving and cleaning up, or marking the source
    ''' .failed. The UI is then restored and the timers restarted.
    ''' </summary>
    Public Sub Verified()
        t.Stop()
        updatetimer.Stop()
        frmMovie.btnQuit.Enabled = False
        frmMovie.btnRetry.Enabled = False
        frmMovie.btnViewLog.Enabled = False
        frmMovie.btnWriteTags.Enabled = False
        frmMovie.btnForceSearch.Enabled = False
        frmMovie.btnCancel.Enabled = True
        frmMovie.btnCancel.Visible = True
        frmMovie.ToolStrip1.Enabled = False
        PleaseWait("Converting. This may take several hours.")
        Dim moviegenre As Object
        ' RunSynchronously runs the task on this thread, so the wait window is shown again before
        ' Wait returns.
        Dim waittask As New Task(Sub() PleaseWait("Converting. This may take several hours."))
        waittask.RunSynchronously()
        waittask.Wait()

        Dim xmls As Object
        Dim tmdb As Object
        Dim currentselection As Object

        currentselection = frmMovie.lbMovies.SelectedIndex

        ' SelectedIndex is -1 when tagmovie found no candidate. Then all metadata work is skipped,
        ' while conversion and the move still run.
        If currentselection >= 0 Then

            frmPleaseWait.Close()
            frmMovie.Enabled = True
            frmMovie.Focus()

            WriteLog("")
            WriteLog("Converting " & mname(currentselection) & ". This may take several hours.")
            WriteLog("")

            WriteLog("http://api.themoviedb.org/3/movie/" & id(currentselection) & "?api_key=" & "***" & "&language=en")
            tmdb = New WatTmdb.V3.Tmdb(MOVIEAPIKEY)
            Dim movieinfo = tmdb.getmovieinfo(id(currentselection))

            Try
                ' Only the first genre is used. A movie with no genres leaves moviegenre unset,
                ' because the exception is swallowed.
                moviegenre = movieinfo.genres(0).name
            Catch ex As Exception

            End Try


            longoverview(currentselection) = movieinfo.overview
            ' Same cut as for TV: at most 255 characters, ending at the last full stop, or the
            ' plain first 255 characters when there is none.
            overview(currentselection) = Left(Left(longoverview(currentselection), 255), InStrRev(Left(longoverview(currentselection), 255), ".", -1))

            If overview(currentselection) = "" Then overview(currentselection) = Left(longoverview(currentselection), 255)


            Dim releases = tmdb.getmoviereleases(id(currentselection))

            ' Only the US certification is taken. Without one, rating keeps the empty slot
            ' ClearVariables made.
            For Each country As Object In releases.countries
                If country.iso_3166_1 = "US" Then
                    rating(currentselection) = country.certification
                    Exit For
                End If
            Next

            xmls = "<?xml version='1.0' encoding='UTF-8'?><!DOCTYPE plist PUBLIC '-//Apple Computer//DTD PLIST 1.0//EN' 'http://www.apple.com/DTDs/PropertyList-1.0.dtd'><plist version=""1.0""><dict>"

            xmls = xmls & "<key>cast</key><array>"

            Dim casts = tmdb.getmoviecast(id(currentselection))

            For Each castmember As Object In casts.cast
                xmls = xmls & ("<dict><key>name</key><string>" + castmember.name + "</string></dict>")
            Next
            xmls = xmls & "</array>"

            xmls = xmls & "<key>directors</key><array>"
            ' Crew members go into directors or producers only when their job equals "Director" or
            ' "Producer" exactly.
            For Each crewmember As Object In casts.crew
                If crewmember.job = "Director" Then xmls = xmls & ("<dict><key>name</key><string>" + crewmember.name + "</string></dict>")
            Next
            xmls = xmls & "</array>"

            xmls = xmls & "<key>producers</key><array>"
            For Each crewmember As Object In casts.crew
                If crewmember.job = "Producer" Then xmls = xmls & ("<dict><key>name</key><string>" + crewmember.name + "</string></dict>")
            Next
            xmls = xmls & "</array>"

            xmls = xmls & "</dict></plist>"


            ' Shell waits for the download to finish, so the poster exists before tagging.
            ' wget.exe is run by name without the Currentdir prefix used elsewhere.
            Shell("wget.exe " & QuoteArg(graphicurl(currentselection)) & " -O " & QuoteArg(banner), , True)


        End If

        ' moviefilename keeps the bare cleaned name for the destination in movetofolder, while
        ' filename becomes the working path.
        filename = CheckAndClean(filename)
        Dim moviefilename = filename

        If convertfirst = True Then
            filename = workingfolder + filename
            ' foldername is the output path without .m4v. For discs it is deleted recursively
            ' during cleanup.
            foldername = Replace(filename, ".m4v", "")
            WriteLog("Conversion is required.")
            ' A fullfilename of three characters or fewer is a drive root such as D:\, which
            ' CheckOptical sets. DVD folders found by the scanners are longer paths and take the
            ' file route below.
            If dvd = True And Len(fullfilename) <= 3 Then
                WriteLog("Converting DVD " & fullfilename & " to " & filename & ".")
                ' The MKV setting's ffmpeg command line is not used for discs. The setting is
                ' switched to M4V2, which SetCmdLine handles in its final branch, and put back
                ' after the encode.
                If GetSetting("Convertag", "Encode", "Setting", "") = "MKV" Then
                    SaveSetting("Convertag", "Encode", "Setting", "M4V2")
                    SetCmdLine()
                    RunExternal(Handbrakev, " -i " & fullfilename & " " & HBCmdLine & Chr(34) & filename & Chr(34))
                    SaveSetting("Convertag", "Encode", "Setting", "MKV")
                    SetCmdLine()
                Else
                    RunExternal(Handbrakev, (" -i " & fullfilename & " " & HBCmdLine & Chr(34) & filename & Chr(34)))
                End If
                WriteLog("Ejecting DVD")
            Else
                WriteLog("Converting " & fullfilename & " to " & filename & ".")
                pushover("Converting " & fullfilename)
                Dim proc1 As New Process
                Dim start1 As New ProcessStartInfo((Currentdir & "ffprobe.exe"), (" -i " & Chr(34) & fullfilename & Chr(34)))
                start1.UseShellExecute = False
                start1.RedirectStandardError = True
                proc1.StartInfo = start1
                proc1.Start()
                Dim cmdOutput As String
                Using sr As StreamReader = proc1.StandardError
                    cmdOutput = sr.ReadToEnd()


                End Using

                Dim convertcmdline As Object = HBCmdLine
                ' Same codec test as for TV episodes, but here a sidecar file ending .en.srt is
                ' looked for rather than plain .srt.
                If InStr(cmdOutput, "Video: h264") = 0 And InStr(cmdOutput, "Video: x264") = 0 Then convertcmdline = Replace(HBCmdLine, "-c:v copy", "-c:v libx264", 1, -1, CompareMethod.Text)

                If File.Exists(Replace(fullfilename, Extension, ".en.srt")) Then
                    RunExternal(Handbrakev, " -i " & Chr(34) & fullfilename & Chr(34) & " -i " & Chr(34) & Replace(fullfilename, Extension, ".en.srt") & Chr(34) & convertcmdline & " -map 1 -c:s mov_text " & Chr(34) & filename & Chr(34))
                Else
                    RunExternal(Handbrakev, (" -i " & Chr(34) & fullfilename & Chr(34) & convertcmdline & " " & Chr(34) & filename & Chr(34)))
                End If

            End If

        Else
            ' No conversion needed, so the original file is tagged and moved in place.
            filename = fullfilename

        End If

        If cancelled <> True And success = True Then
            WriteLog("Conversion completed succesfully")
            ' A DVD folder is renamed so its path loses the video_ts and stream markers the
            ' scanners look for.
            If dvd = True And Len(fullfilename) > 3 Then
                WriteLog("Renaming " & fullfilename & " to " & Replace(fullfilename, "VIDEO_TS", "DONE"))
                Dim newname
                newname = Replace(fullfilename, "stream", "done")
                newname = Replace(newname, "video_ts", "DONE")
                Directory.Move(fullfilename, newname)
            End If

            If currentselection >= 0 Then
                ' Every value is quoted with QuoteArg, so names, the plist and descriptions with
                ' spaces or quotes reach the tagger as single arguments.
                Dim artworkparameters As Object = QuoteArg(filename) & " --hdvideo true" & " --title " & QuoteArg(mname(currentselection)) & " --stik " & Chr(34) & "Short Film" & Chr(34) & " --rDNSatom " & QuoteArg(xmls) & " name=iTunMOVI domain=com.apple.iTunes --genre " & QuoteArg(moviegenre) & " --year " & QuoteArg(released(currentselection)) & " --description " & QuoteArg(overview(currentselection)) & " --artwork " & QuoteArg(banner) & " --contentRating " & QuoteArg(rating(currentselection)) & " --longdesc " & QuoteArg(longoverview(currentselection)) & " -W"
                WriteLog("Tagging movie.")
                RunExternal(Currentdir & "atomicparsley.exe", artworkparameters)

                Sleep(5000)

                WriteLog("")

                WriteLog("Writing tags for " & mname(currentselection))

                WriteLog("")
                WriteLog("Tagged as:")


                WriteLog("Movie: " & mname(currentselection))

                WriteLog("Description: " + longoverview(currentselection))

                WriteLog("Year: " + released(currentselection))
                WriteLog("Genre: " + moviegenre)
                WriteLog("Artwork: " + graphicurl(currentselection))
                WriteLog("")


            End If

            WriteLog("Moving " & filename & " to " & movetofolder & ".")
            ' Moved to movetofolder under the bare cleaned name, not under the working path's
            ' name.
            File.Move(filename, movetofolder & "\" & moviefilename)
            pushover("Converted " & If(currentselection >= 0, mname(currentselection), moviefilename))
            UpdateXBMC()


            ' Only a converted source from a folder is removed or renamed. A disc is left alone.
            If dvd <> True And convertfirst = True Then
                WriteLog("Cleanup - Deleting " & fullfilename & ".")

                If DebugMode = True Then
                    File.Move(fullfilename, fullfilename + ".done")
                Else
                    File.Delete(fullfilename)
                    WriteLog("Creating dummy file " & fullfilename & ".")
                End If
            End If

        Else
            WriteLog(vbCrLf & vbCrLf & "Encoding failed or was cancelled.")
            WriteLog("Cleanup - Deleting " & filename & ".")
            ' The partial output is deleted. A disc in a drive cannot be renamed, so only other
            ' sources get the .failed suffix.
            File.Delete(filename)

            If dvd = True And Len(fullfilename) <= 3 Then

            Else
                WriteLog("Moving " & fullfilename & " to " & fullfilename + ".failed")
                File.Move(fullfilename, fullfilename + ".failed")
            End If
            checkforfailed()
        End If

        For Each foundFile As String In Directory.GetFiles(Currentdir, "*.xml")
            WriteLog("Cleanup - Deleting " & foundFile & ".")
            System.IO.File.Delete(foundFile)
        Next
        For Each foundFile As String In Directory.GetFiles(Currentdir, "*.jpg")
            WriteLog("Cleanup - Deleting " & foundFile & ".")
            System.IO.File.Delete(foundFile)
        Next

        ' For discs, the temporary folder named after the output is removed, with all its
        ' contents. Errors are only logged.
        If dvd = True Then
            Try
                WriteLog("Cleanup - Deleting " & foldername & ".")
                Directory.Delete(foldername, True)
            Catch ex As Exception
                WriteLog(ex.ToString)
            End Try
        End If

        frmMovie.lblDate.Text = ""
        frmMovie.rtbOverview.Text = ""
        frmMovie.lbMovies.Items.Clear()
        frmMovie.pbartwork.Image = Nothing
        frmMovie.btnWriteTags.Enabled = False
        frmMovie.Enabled = True
        frmMovie.Focus()
        t.Start()
        updatetimer.Start()
        ClearVariables()

    End Sub

    ''' <summary>
    ''' Blocks the calling thread, so unlike RunExternal the window does not repaint during the
    ''' pause.
    ''' </summary>
    Private Sub sleep(p1 As Integer)
        Threading.Thread.Sleep(p1)
    End Sub

    Public Sub handbrake()
        ' Starts the encoder without waiting for it or capturing its output. The output goes to
        ' Currentdir with .m4v appended to filename.
        Process.Start(Handbrakev, ("-i """ & fullfilename & """ -o """ & Currentdir & filename & ".m4v""" & " --main-feature --preset=AppleTV"))
    End Sub


    ''' <summary>
    ''' Scans the whole watchfolder and processes at most one file per call, the first eligible one
    ''' in sorted path order. The next call picks up the next file. It does nothing while a disc is
    ''' in progress. It needs a reachable network and more than 10 GB free at movetofolder, and the
    ''' timers and watcher stay off until the end.
    ''' </summary>
    Public Sub ShowFolders()
        watcher.EnableRaisingEvents = False
        t.Stop()
        updatetimer.Stop()

        If dvd <> True Then
            PleaseWait("Please wait while we scan for video files.")
            Dim InternetAvailable As Boolean = True

            Dim urls() As Object = {"http://www.google.com"}
            For Each Url2 As Object In urls
                If Not IsConnectionAvailable(Url2) Then
                    InternetAvailable = False
                    Exit For
                End If
            Next

            If InternetAvailable Then
                CheckSpace()
                If GetFreeSpace(movetofolder) > 10 And watchfolder <> "" Then
                    allFiles.Clear()
                    allFiles.AddRange(Findfiletype(watchfolder, "*.m4v"))
                    allFiles.AddRange(Findfiletype(watchfolder, "*.mp4"))
                    allFiles.AddRange(Findfiletype(watchfolder, "*.avi"))
                    allFiles.AddRange(Findfiletype(watchfolder, "*.mkv"))
                    allFiles.AddRange(Findfiletype(watchfolder, "*.ts"))
                    allFiles.AddRange(Findfiletype(watchfolder, "*.vob"))
                    allFiles.AddRange(Findfiletype(watchfolder, "*.m2ts"))
                    ' Sorting fixes the order, so files are handled alphabetically by full path.
                    allFiles.Sort()
                    checkforfailed()

                    Dim discpos As Object

                    Dim CurrentFile As Integer
                    For CurrentFile = 0 To allFiles.Count - 1

                        Dim foundFile As New IO.FileInfo(allFiles(CurrentFile))


                        Extension = Path.GetExtension(allFiles(CurrentFile))
                        ' Files inside a VIDEO_TS or BDMV folder are disc content. The BDMV test
                        ' is case-sensitive, while the VIDEO_TS test upper-cases the folder name
                        ' first.
                        discpos = InStr(UCase(foundFile.DirectoryName), "VIDEO_TS")
                        If discpos = 0 Then discpos = InStr(foundFile.DirectoryName, "BDMV")

                        ' A file qualifies when it has a supported extension, is over 100 bytes,
                        ' lies outside movetofolder and can be opened exclusively. The part of the
                        ' path below watchfolder must also not contain one excluded name. .vob and
                        ' .m2ts files never pass this test, and reach the disc branch only through
                        ' their folder.
                        If (Extension = ".mkv" Or Extension = ".m4v" Or Extension = ".mp4" Or Extension = ".avi" Or Extension = ".ts") And foundFile.Length > 100 And InStr(UCase(allFiles(CurrentFile)), UCase(movetofolder)) = 0 And Not FileInUse(allFiles(CurrentFile)) And InStr(Replace(allFiles(CurrentFile), watchfolder, ""), "fix.mkv", CompareMethod.Text) = 0 Then
                            fullfilename = LCase(allFiles(CurrentFile))
                            filename = Replace(fullfilename, watchfolder, "", 1, -1, CompareMethod.Binary)
                            WriteLog("Found " & fullfilename & ".")

                            ' Keeps only the last path segment, e.g. movies\heat 1995.mkv becomes
                            ' heat 1995.mkv.
                            Do While InStr(filename, "\") > 0
                                filename = Mid(filename, InStr(filename, "\") + 1, Len(filename))
                            Loop

                            workingfolder = tempfolder & "\"

                            If MediaType() = TVShow Then
                                WriteLog(filename & " is a TV show.")
                                frmPleaseWait.Close()
                                frmMovie.Enabled = True
                                frmMovie.Focus()
                                tagtvShow()
                            Else

                                WriteLog(filename & " is a movie.")
                                frmPleaseWait.Close()
                                frmMovie.Enabled = True
                                frmMovie.Focus()

                                tagmovie()

                            End If
                            Exit For
                        ElseIf discpos > 0 And InStr(foundFile.DirectoryName, "done") = 0 Then
                            filename = Replace(Replace(foundFile.DirectoryName, "/", "\"), "\VIDEO_TS", "", 1, -1, CompareMethod.Text)
                            filename = LCase(Replace(filename, "\BDMV\STREAM", ""))
                            fullfilename = LCase(foundFile.Directory.ToString)

                            ' Paths containing ".ripit" are passed over and left for a later scan.
                            If InStr(allFiles(CurrentFile), ".ripit") = 0 Then
                                Do While InStr(filename, "\") > 0
                                    filename = LCase(Mid(filename, InStr(filename, "\") + 1, Len(filename)))
                                Loop


                                WriteLog(filename & " is a DVD movie.")
                                dvd = True
                                convertfirst = True
                                frmPleaseWait.Close()
                                frmMovie.Enabled = True
                                frmMovie.Focus()


                                tagmovie()
                                Exit For

                            End If
                        End If

                    Next
                End If
            Else
                WriteLog("Internet connection is not available.")
                nointernet()
            End If

            frmPleaseWait.Close()
            frmMovie.Enabled = True
            frmMovie.Focus()

        End If

        ClearVariables()

        t.Start()
        updatetimer.Start()

    End Sub
    ''' <summary>
    ''' Handles one file the watcher reports, applying the same filters as ShowFolders except the
    ''' excluded-name test. The three lookup services must all answer, or nothing is processed. It
    ''' always ends by restoring the UI, restarting the timers and re-enabling the watcher.
    ''' </summary>
    Public Sub newfile(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)

        queuelist.Enqueue(e.ToString)

        Dim InternetAvailable As Boolean = True
        Dim urls() As Object = {"http://api.dvdxml.com/", "http://www.thetvdb.com", "http://api.themoviedb.org"}
        For Each Url2 As Object In urls
            If Not IsConnectionAvailable(Url2) Then
                InternetAvailable = False
                Exit For
            End If
        Next

        If InternetAvailable Then
            CheckSpace()

            If GetFreeSpace(movetofolder) > 10 And watchfolder <> "" Then
                checkforfailed()

                Dim foundFile As New IO.FileInfo(e.FullPath)
                Extension = Path.GetExtension(e.FullPath)
                Dim discpos As Object

                discpos = InStr(UCase(foundFile.DirectoryName), "VIDEO_TS")

                If discpos = 0 Then discpos = InStr(foundFile.DirectoryName, "BDMV")

                Dim upperpath As String = UCase(e.FullPath)

                ' Compares against the upper-cased path, so a file created inside movetofolder is
                ' ignored whatever its case.
                If (Extension = ".mkv" Or Extension = ".m4v" Or Extension = ".mp4" Or Extension = ".avi" Or Extension = ".ts") And foundFile.Length > 100 And InStr(upperpath, UCase(movetofolder)) = 0 And Not FileInUse(e.FullPath) Then

                    fullfilename = LCase(e.FullPath)
                    filename = Replace(fullfilename, watchfolder, "")
                    WriteLog("Found " & fullfilename & ".")


                    Do While InStr(filename, "\") > 0
                        filename = Mid(filename, InStr(filename, "\") + 1, Len(filename))
                    Loop

                    workingfolder = tempfolder & "\"
                    If MediaType() = TVShow Then
                        WriteLog(filename & " is a TV show.")
                        frmPleaseWait.Close()
                        frmMovie.Enabled = True
                        frmMovie.Focus()
                        tagtvShow()
                    Else
                        WriteLog(filename & " is a movie.")
                        frmPleaseWait.Close()
                        frmMovie.Enabled = True
                        frmMovie.Focus()
                        tagmovie()
                    End If

                ElseIf discpos > 0 And InStr(foundFile.DirectoryName, "done") = 0 Then
                    filename = Replace(Replace(foundFile.DirectoryName, "/", "\"), "\VIDEO_TS", "", 1, -1, CompareMethod.Text)
                    filename = LCase(Replace(filename, "\BDMV\STREAM", ""))
                    fullfilename = LCase(foundFile.Directory.ToString)

                    If InStr(e.FullPath, ".ripit") = 0 Then
                        Do While InStr(filename, "\") > 0
                            filename = LCase(Mid(filename, InStr(filename, "\") + 1, Len(filename)))
                        Loop

                        WriteLog(filename & " is a DVD movie.")
                        dvd = True
                        convertfirst = True
                        frmPleaseWait.Close()
                        frmMovie.Enabled = True
                        frmMovie.Focus()
                        tagmovie()

                    End If
                End If
            End If
        Else
            WriteLog("Internet connection is not available.")
            nointernet()
        End If


        frmPleaseWait.Close()
        frmMovie.Enabled = True
        frmMovie.Focus()

        ClearVariables()
        t.Start()
        updatetimer.Start()
        watcher.EnableRaisingEvents = True
    End Sub

    Public Sub WriteLog(ByVal sLogEntry As String)
        ' Any error jumps to the end, so a failed log write is dropped silently and never reaches
        ' the caller.
        On Error GoTo LogEnd

        Dim objFSO As Object
        Dim objTextStream As Object
        Dim objFile1 As New FileInfo(sLogFile)
        If objFile1.Directory.Exists = False Then
            System.IO.Directory.CreateDirectory(objFile1.Directory.FullName)
        End If

        objFSO = CreateObject("Scripting.FileSystemObject")

        iLogSize = GetLogSize(sLogFile)

        ' Past MaxLogSize the log is copied to sLogPath under a name made of month, day and year
        ' digits with no separators, overwriting any existing copy. The log is then deleted and
        ' starts again below.
        If iLogSize > MaxLogSize Then
            objFSO.CopyFile(sLogFile, sLogPath & (Now.Month.ToString) & (Now.Day.ToString) & (Now.Year.ToString) & ".log", True)
            objTextStream = Nothing
            objFSO.DeleteFile(sLogFile)
        End If

        ' Mode 8 opens the file for appending, and True creates it if missing.
        objTextStream = objFSO.OpenTextFile(sLogFile, 8, True)

        ' Each entry is surrounded by blank lines and prefixed with the time and a tab. The same
        ' text also goes to the application log.
        objTextStream.WriteLine(Microsoft.VisualBasic.vbNewLine & Now & vbTab & sLogEntry & Microsoft.VisualBasic.vbNewLine)

        objTextStream.Close()
        My.Application.Log.WriteEntry(Microsoft.VisualBasic.vbNewLine & Now & vbTab & sLogEntry & Microsoft.VisualBasic.vbNewLine)
LogEnd:
    End Sub

    ''' <summary>
    ''' Chooses the encoder program and the options placed between the input and the output path.
    ''' MKV uses ffmpeg to copy video and make an AC3 and an AAC audio track. M4V uses the encoder
    ''' CLI with the AppleTV preset. Any other value, including M4V2 or no setting, uses AppleTV 3.
    ''' The CLI options end with " -o ", so callers append the output path right after them.
    ''' </summary>
    Public Sub SetCmdLine()
        If GetSetting("Convertag", "Encode", "Setting") = "MKV" Then

            Handbrakev = Currentdir & "ffmpeg.exe"
            HBCmdLine = " -strict -2 -map 0:v:0 -map 0:a:0 -map 0:a:0 -c:v copy -c:a:0 ac3 -b:a:0 640k -c:a:1 aac -b:a:1 160k -c:s mov_text -movflags +faststart"

        ElseIf GetSetting("Convertag", "Encode", "Setting") = "M4V" Then
            ' The trailing space in these program names is trimmed by RunExternal.
            If is64bit = True Then
                Handbrakev = Currentdir & "Handbrakecli64.exe "
            Else
                Handbrakev = Currentdir & "Handbrakecli.exe "
            End If
            HBCmdLine = DefaultHBCmdline & " --preset=""AppleTV"" -o "

        Else
            If is64bit = True Then
                Handbrakev = Currentdir & "Handbrakecli64.exe "
            Else
                Handbrakev = Currentdir & "Handbrakecli.exe "
            End If
            HBCmdLine = DefaultHBCmdline & " --preset=""AppleTV 3"" -o "

        End If

    End Sub

    ''' <summary>
    ''' Resets all per-file state between files. success is set True, so a file that needs no
    ''' conversion still passes the success checks. The result arrays are recreated with slots 0 to
    ''' 100. The UI is unlocked, and the watcher is re-enabled only when it has a path.
    ''' </summary>
    Public Sub ClearVariables()
        season = Nothing
        foldername = Nothing
        MovieName = Nothing
        returnvalue = Nothing
        TVPoster = True
        AirDate = Nothing
        banner = Nothing
        TVGraphicURL = Nothing
        longdesc = Nothing
        seriesname = Nothing
        genre = Nothing
        EpisodeName = Nothing
        episodexml = Nothing
        TVOverview = Nothing
        convertfirst = Nothing
        series = Nothing
        GuestStars = Nothing
        Guests = Nothing
        Directors = Nothing
        Writers = Nothing
        Actor = Nothing
        success = True
        Episode = Nothing
        convertfirst = Nothing
        dvd = Nothing
        genre = Nothing
        cancelled = Nothing
        ReDim overview(100)
        ReDim mname(100)
        ReDim id(100)
        ReDim longoverview(100)
        ReDim graphicurl(100)
        ReDim rating(100)
        convertfirst = Nothing
        ReDim released(100)
        fullfilename = Nothing
        filename = Nothing
        frmMovie.lblDate.Text = Nothing
        frmMovie.lbMovies.Items.Clear()
        frmMovie.pbartwork.Image = Nothing
        frmMovie.rtbOverview.Text = Nothing
        frmPleaseWait.Close()
        frmMovie.Enabled = True
        With frmMovie
            .btnCancel.Enabled = False
            .btnCancel.Visible = False
            .btnForceSearch.Enabled = True
            .btnQuit.Enabled = True
            .btnViewLog.Enabled = True
            .ToolStrip1.Enabled = True
            If .FileSystemWatcher1.Path <> "" Then .FileSystemWatcher1.EnableRaisingEvents = True
        End With

        ' Processes pending window messages so the cleared form repaints before the next file
        ' starts.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Sends a plain-text message over SMTP on port 587 with SSL. Send failures are swallowed, so
    ''' callers never see an error.
    ''' </summary>
    Public Sub Sendmail(ByVal Sendto As String, ByVal subject As String, ByVal from As String, ByVal msgbody As String)

        Dim SmtpMail As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient()
        Dim mailMsg As New MailMessage()

        SmtpMail.EnableSsl = True
        SmtpMail.Credentials = New System.Net.NetworkCredential("mailer@mail.example", "YOUR_SMTP_PASSWORD")
        SmtpMail.Port = 587
        SmtpMail.Host = "smtp.gmail.com"
        mailMsg = New MailMessage()
        mailMsg.From = New MailAddress(from)
        mailMsg.To.Add(Sendto)
        mailMsg.Subject = subject
        mailMsg.Body = msgbody
        Try
            SmtpMail.Send(mailMsg)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub CheckSpace()
        Try
            ' Warns once per day when movetofolder has under 50 GB free. The saved LastSent date
            ' stops repeats until the next day, and any error skips the warning.
            If (GetFreeSpace(movetofolder) < 50) And (Date.Compare(My.Settings.LastSent, Today) <> 0) Then
                pushover(My.Computer.Name & " has only " & GetFreeSpace(movetofolder) & "gb of free space on their server.")
                My.Settings.LastSent = Today
                My.Settings.Save()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renames each file found by the last checkforfailed scan back by removing ".failed" from its
    ''' path, so the next scan picks it up again. Failures are logged one by one.
    ''' </summary>
    Public Sub ResetFails()

        For Each s As Object In failedfiles
            Try
                System.IO.File.Move(s, Replace(s, ".failed", ""))
            Catch ex As Exception
                WriteLog("Unable to rename " & s.ToString & ". " & ex.ToString)
            End Try
        Next s

        frmMovie.btnRetry.Enabled = False
    End Sub

    ''' <summary>
    ''' Rebuilds failedfiles from every .failed file under watchfolder, searching subfolders too.
    ''' Retry is enabled only when at least one exists.
    ''' </summary>
    Public Sub checkforfailed()
        Try
            frmMovie.Enabled = False
            failedfiles.Clear()
            failedfiles.AddRange(Findfiletype(watchfolder, "*.failed"))

            If failedfiles.Count > 0 Then
                frmMovie.btnRetry.Enabled = True
            Else
                frmMovie.btnRetry.Enabled = False
            End If

            frmMovie.Enabled = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Looks at every optical drive for a video_ts folder. For each one found, it names the movie
    ''' from dvdxml or, when that knows none, from the volume label with underscores turned into
    ''' spaces. It then runs tagmovie with fullfilename set to the drive root.
    ''' </summary>
    Public Sub CheckOptical()
        frmMovie.btnWriteTags.Enabled = False
        PleaseWait("Checking for DVD movie.")
        Try

            For Each drive As DriveInfo In DriveInfo.GetDrives()
                If drive.DriveType = DriveType.CDRom Then
                    Dim dev As New DirectoryInfo((drive.Name & "\video_ts"))
                    If dev.Exists Then

                        dvd = True
                        Debug.WriteLine(drive.Name)

                        fullfilename = drive.Name
                        Try
                            filename = Replace(drive.VolumeLabel, "_", " ")
                            driveletter = drive.Name

                            ' dvdxml returns " 0", with a leading space from Str, when it knows no
                            ' title.
                            If dvdxml(driveletter) = " 0" Then
                                filename = Replace(drive.VolumeLabel, "_", " ")

                            Else
                                filename = dvdxml(driveletter)

                            End If

                        Catch ex As IOException
                            frmMovie.rtbOverview.Text = "Optical drive is not ready."
                        End Try


                        frmPleaseWait.Close()
                        frmMovie.Enabled = True
                        frmMovie.Focus()
                        tagmovie()
                        dvd = True
                    End If

                End If
            Next

        Catch ex As Exception

        End Try


    End Sub

    Private Sub nointernet()
        frmMovie.rtbOverview.Text = "Internet connection is unavailable as this time."
    End Sub
    ''' <summary>
    ''' The main form stays disabled while the message is up. DoEvents lets the label paint before
    ''' the blocking work that follows.
    ''' </summary>
    Public Sub PleaseWait(ByVal msg As String)
        frmPleaseWait.Show()
        frmMovie.Enabled = False
        frmPleaseWait.lblMsg.Text = msg

        Application.DoEvents()

    End Sub
    Public Sub UpdateXBMC()
        If My.Settings.XBMCIP <> "" Then
            WriteLog("Sending XBMC Update command.")
            Dim WebPage As Object = "http://" & My.Settings.XBMCIP & "/xbmcCmds/xbmcHttp/?parameter=XBMC.updatelibrary%28video%29&command=ExecBuiltIn"
            ' wget writes the reply to standard output, which RunExternal returns. The update
            ' counts as sent when that text contains "OK".
            If InStr(RunExternal(Currentdir & "wget", ("-O - " & Chr(34) & WebPage & Chr(34))), "OK") <> 0 Then
                WriteLog("XBMC update sent succesfully.")
            Else
                WriteLog("XBMC Update failed")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Appends one line with CRLF, creating the folder first. A relative name resolves against the
    ''' current directory, and errors are ignored.
    ''' </summary>
    Public Sub Writetxt(ByVal sLogFile As String, ByVal sLogEntry As String)
        Try

            Dim objFile1 As New FileInfo(sLogFile)
            If objFile1.Directory.Exists = False Then
                System.IO.Directory.CreateDirectory(objFile1.Directory.FullName)
            End If

            IO.File.AppendAllText(sLogFile, sLogEntry & vbCrLf)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' TVShow when filename carries a season and episode mark such as ".S01E02", the one tagtvShow
    ''' parses; else Movie.
    ''' </summary>
    Public Function MediaType() As Integer
        If System.Text.RegularExpressions.Regex.IsMatch(filename, "\.[Ss][0-9]+[Ee][0-9]+") Then Return TVShow
        Return Movie
    End Function

    ''' <summary>
    ''' The files under folder and its subfolders whose names match pattern without regard to case,
    ''' as on Windows, so "*.vob" finds a DVD's VTS_01_1.VOB; none when the folder does not exist.
    ''' </summary>
    Public Function Findfiletype(ByVal folder As String, ByVal pattern As String) As String()
        If Not Directory.Exists(folder) Then Return New String() {}
        ' Like treats * and ? as wildcards. Lower-casing both sides makes the match
        ' case-insensitive, so VTS_01_1.VOB matches *.vob.
        Return Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Where(Function(found) LCase(Path.GetFileName(found)) Like LCase(pattern)).ToArray()
    End Function

    Public Function FileInUse(ByVal path As String) As Boolean
        Try
            ' Opening with no sharing fails while any other process holds the file, for example
            ' one still being copied. Any failure, including denied access, counts as in use.
            Using stream As New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function GetLogSize(ByVal logfile As String) As Long
        If Not File.Exists(logfile) Then Return 0
        Return New FileInfo(logfile).Length
    End Function

    ''' <summary>
    ''' Free space in whole gigabytes of the drive that holds folder: the drive whose root is the
    ''' longest start of the folder's full path.
    ''' </summary>
    Public Function GetFreeSpace(ByVal folder As String) As Long
        Dim full As String = Path.GetFullPath(folder)
        Dim found As DriveInfo = Nothing
        For Each drive As DriveInfo In DriveInfo.GetDrives()
            If full.StartsWith(drive.Name, StringComparison.OrdinalIgnoreCase) AndAlso (found Is Nothing OrElse drive.Name.Length > found.Name.Length) Then found = drive
        Next
        ' Integer division by 2^30 bytes gives whole gigabytes, so 12.9 × 10^9 free bytes gives
        ' 12.
        Return found.AvailableFreeSpace \ 1073741824
    End Function

    ''' <summary>
    ''' The number that follows label in an encoder's output, as in "sync: expecting 5000"; an empty
    ''' string when the label is absent.
    ''' </summary>
    Public Function ReadData(ByVal label As String, ByVal text As String) As String
        Return System.Text.RegularExpressions.Regex.Match(text, System.Text.RegularExpressions.Regex.Escape(label) & "\s*(-?[0-9]+)").Groups(1).Value
    End Function

    ''' <summary>
    ''' Runs program through BackgroundWorker1, keeping the window responsive until it ends, and
    ''' returns the standard output that DoWork captures. A trailing space in the name is dropped, as
    ''' Windows does.
    ''' </summary>
    Public Function RunExternal(ByVal program As String, ByVal arguments As String) As String
        Dim args As New rxargs
        args.filename = Trim(program)
        args.arguments = arguments
        ' returnvalue is cleared first, so a run that captures nothing returns an empty string.
        returnvalue = ""
        frmMovie.BackgroundWorker1.RunWorkerAsync(args)
        ' Polling every 50 ms with DoEvents keeps the window responsive, including the Cancel
        ' button, while the worker runs.
        Do While frmMovie.BackgroundWorker1.IsBusy
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return returnvalue
    End Function

    Public Function IsConnectionAvailable(ByVal url As String) As Boolean
        Try
            ' Any response counts as available. Failures, including HTTP error statuses, which
            ' GetResponse raises as exceptions, count as unavailable.
            Net.WebRequest.Create(url).GetResponse().Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes the reply as UTF-8. Network errors are not caught and reach the caller.
    ''' </summary>
    Public Function JSONRequest(ByVal url As String) As String
        Using client As New Net.WebClient
            client.Encoding = System.Text.Encoding.UTF8
            Return client.DownloadString(url)
        End Using
    End Function

    ''' <summary>
    ''' The first value of key. An answer without the key, such as the empty search
    ''' {"resultCount":0,"results":[]}, gives "Count", which the caller reads as nothing found.
    ''' </summary>
    Public Function FirstJsonValue(ByVal key As String, ByVal json As String) As String
        Dim values As ArrayList = ParseJson(key, json)
        If values.Count = 0 Then Return "Count"
        Return values(0)
    End Function

    ''' <summary>
    ''' Every value of key, at any depth; none when there is no answer yet.
    ''' </summary>
    Public Function ParseJson(ByVal key As String, ByVal json As String) As ArrayList
        Dim values As New ArrayList
        If json <> "" Then
            ' "$.." is JSONPath recursive descent, so a key nested at any depth is found. String
            ' values come back without their quotes.
            For Each value As Newtonsoft.Json.Linq.JToken In Newtonsoft.Json.Linq.JToken.Parse(json).SelectTokens("$.." & key)
                values.Add(value.ToString)
            Next
        End If
        Return values
    End Function

    ''' <summary>
    ''' The results of a TMDb search answer as clsMovie items.
    ''' </summary>
    Public Function ParseMovieResults(ByVal json As String) As ArrayList
        ' Json.NET matches property names to fields ignoring case, so the JSON "id" fills ID. An
        ' answer without "results" raises an exception.
        Return New ArrayList(Newtonsoft.Json.Linq.JObject.Parse(json)("results").ToObject(Of List(Of clsMovie))())
    End Function

    Public Sub LoadWebImageToPictureBox(ByVal box As PictureBox, ByVal url As String)
        Try
            ' Load downloads the image synchronously. Any failure leaves the box empty rather than
            ' raising an error.
            box.Load(url)
        Catch ex As Exception
            box.Image = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Posts the message to the Pushover API. Failures are ignored, so a notification problem never
    ''' stops processing.
    ''' </summary>
    Public Sub pushover(ByVal message As String)
        Dim values As New Specialized.NameValueCollection
        values.Add("token", "YOUR_PUSHOVER_APP_KEY")
        values.Add("user", "YOUR_PUSHOVER_USER_KEY")
        values.Add("message", message)
        Try
            Using client As New Net.WebClient
                client.UploadValues("http://api.pushover.net/1/messages.json", values)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The title that dvdxml gives for the disc in drive, identified by the MD5 of its
    ''' VIDEO_TS.IFO; " 0" when it knows none.
    ''' </summary>
    Public Function dvdxml(ByVal drive As String) As String
        ' The disc id is the MD5 of video_ts.ifo as upper-case hex without dashes, so bytes 0A 1B
        ' give "0A1B".
        Dim discid As String = BitConverter.ToString(Security.Cryptography.MD5.Create().ComputeHash(File.ReadAllBytes(drive & "\video_ts\video_ts.ifo"))).Replace("-", "")
        Dim doc As New XmlDocument
        doc.Load("http://api.dvdxml.com/lookup?discid=" & discid)
        Dim title As XmlNode = doc.SelectSingleNode("dvd/title")
        If title Is Nothing Then Return Str(0)
        Return title.InnerText
    End Function

    ''' <summary>
    ''' Field names follow the TMDb search result keys, so ParseMovieResults can fill them directly.
    ''' Keys absent from the answer leave their fields Nothing.
    ''' </summary>
    Public Class clsMovie
        Public title As String
        Public poster_path As String
        Public Genre As String
        Public Overview As String
        Public release_date As String
        Public Rating As String
        Public ID As String
        Public backdrop_path As String
        Public original_title As String
        Public popularity As String

    End Class

    Public Class clsCast
        Public name As String


    End Class

    ''' <summary>
    ''' Carries the program and its arguments to BackgroundWorker1 as the single argument of
    ''' RunWorkerAsync.
    ''' </summary>
    Public Class rxargs
        Public filename As String
        Public arguments As String
    End Class
End Module
