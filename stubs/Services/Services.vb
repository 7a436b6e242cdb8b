' A stand-in for the online services (TheTVDB, TMDb, iTunes search, Pushover, dvdxml, XBMC, the update site,
' connectivity checks) used for runs and tests. Usage: mono Services.exe PORT RECORDFILE [CATALOG]
' It answers as an HTTP proxy (absolute URLs) or a plain server (Host header), on 127.0.0.1 only.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Module Program
    Dim RecordPath, CatalogPath As String
    ReadOnly Lock As New Object, U8 As New UTF8Encoding(False)
    Const NoMovie = "{""status_code"":34,""status_message"":""Not found""}"

    Class Reply
        Public Code As Integer, Type As String, Body As Byte()
    End Class

    Function R(code As Integer, type As String, body As Object) As Reply
        Return New Reply With {.Code = code, .Type = type, .Body = If(TypeOf body Is Byte(), body, U8.GetBytes(CStr(body)))}
    End Function

    Sub Main(args As String())
        If args.Length < 2 Then Console.Error.WriteLine("usage: mono Services.exe PORT RECORDFILE [CATALOG]") : Environment.Exit(2)
        RecordPath = Path.GetFullPath(args(1))
        Directory.CreateDirectory(Path.GetDirectoryName(RecordPath))
        CatalogPath = Path.GetFullPath(If(args.Length > 2, args(2), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalog.xml")))
        Dim listener As New TcpListener(Net.IPAddress.Loopback, CInt(args(0)))
        listener.Start(100)
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Do
            Dim c = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(c)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Try
            Using client
                Dim s = client.GetStream(), head As New StringBuilder
                s.ReadTimeout = 15000
                Do Until head.ToString().EndsWith(vbLf & vbLf)
                    Dim b = s.ReadByte()
                    If b < 0 OrElse head.Length > 65536 Then Return
                    If b <> 13 Then head.Append(ChrW(b))
                Loop
                Dim text = head.ToString(), parts = text.Split(ChrW(10))(0).Split(" "c)
                Dim h = Function(name As String) Regex.Match(text, "^" & name & ":[ \t]*(.*?)\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Groups(1).Value
                Dim len = CInt(Val(h("Content-Length"))), got = 0
                If len > 0 AndAlso h("Expect") <> "" Then Send(s, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim body(len - 1) As Byte
                While got < len
                    Dim n = s.Read(body, got, len - got)
                    If n <= 0 Then Exit While
                    got += n
                End While
                Dim cnt = If(parts.Length > 2 AndAlso parts.Last().StartsWith("HTTP/"), parts.Length - 2, parts.Length - 1)
                Dim rep As Reply
                Try
                    rep = Handle(parts(0).ToUpperInvariant(), String.Join("%20", parts, 1, cnt), h("Host"), U8.GetString(body, 0, got))
                Catch ex As Exception
                    Console.Error.WriteLine(ex.ToString())
                    rep = R(500, "text/plain", ex.Message)
                End Try
                ' Every status other than 200 goes out with the reason phrase Not OK rather than
                ' its standard one, such as Not Found, and each connection is closed after one
                ' reply, whereas HTTP/1.1 keeps connections open by default.
                Send(s, "HTTP/1.1 " & rep.Code & If(rep.Code = 200, " OK", " Not OK") & vbCrLf &
                        "Content-Type: " & rep.Type & vbCrLf & "Content-Length: " & rep.Body.Length & vbCrLf &
                        "Connection: close" & vbCrLf & "Proxy-Connection: close" & vbCrLf & vbCrLf)
                If parts(0) <> "HEAD" Then s.Write(rep.Body, 0, rep.Body.Length)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("connection: " & ex.Message)
        End Try
    End Sub

    Sub Send(s As Stream, text As String)
        s.Write(Encoding.ASCII.GetBytes(text), 0, text.Length)
    End Sub

    Sub Record(service As String, detail As String)
        SyncLock Lock
            File.AppendAllText(RecordPath, service & vbTab & Regex.Replace(detail, "\r\n|\r|\n", " ") & vbLf, U8)
        End SyncLock
    End Sub

    Function Dec(v As String) As String
        Return Uri.UnescapeDataString(v.Replace("+", " "))
    End Function

    Sub AddForm(q As Dictionary(Of String, String), text As String)
        For Each pair In text.Split("&"c).Where(Function(x) x <> "")
            Dim i = pair.IndexOf("="c)
            q(Dec(If(i < 0, pair, pair.Substring(0, i)))) = If(i < 0, "", Dec(pair.Substring(i + 1)))
        Next
    End Sub

    ' Lower case, punctuation dropped, single spaces.
    Function Norm(s As String) As String
        Return Regex.Replace(Regex.Replace(LCase(If(s, "")), "[^\p{L}\p{N}\s]", ""), "\s+", " ").Trim()
    End Function

    Function Pipes(s As String) As String
        Return If(s = "", "", "|" & s & "|")
    End Function

    ' JSON: Raw holds text that is already JSON; other values are written by their type.
    Class Raw
        Public Text As String
    End Class

    Function Arr(items As IEnumerable(Of String)) As Raw
        Return New Raw With {.Text = "[" & String.Join(",", items) & "]"}
    End Function

    Function J(v As Object) As String
        If TypeOf v Is Raw Then Return v.Text
        If TypeOf v Is Integer OrElse TypeOf v Is Boolean Then Return LCase(v.ToString())
        If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
        Return """" & Regex.Replace(CStr(v), "[""\\\x00-\x1f]", Function(m) If(m.Value < " ", "\u" & AscW(m.Value).ToString("x4"), "\" & m.Value)) & """"
    End Function

    Function Obj(ParamArray kv As Object()) As String
        Return "{" & String.Join(",", Enumerable.Range(0, kv.Length \ 2).Select(Function(i) J(kv(2 * i)) & ":" & J(kv(2 * i + 1)))) & "}"
    End Function

    Function Json(code As Integer, text As String) As Reply
        Return R(code, "application/json; charset=utf-8", text)
    End Function

    ' XML: X("Series", "id", 1, "SeriesName", "A") gives <Series><id>1</id><SeriesName>A</SeriesName></Series>.
    Function X(name As String, ParamArray kv As Object()) As XElement
        Return New XElement(name, Enumerable.Range(0, kv.Length \ 2).Select(Function(i) New XElement(CStr(kv(2 * i)), kv(2 * i + 1))))
    End Function

    Function Xml(root As String, items As IEnumerable(Of XElement)) As Reply
        Dim e As New XElement(root, items)
        If Not e.HasElements Then e.Value = ""
        Return R(200, "text/xml; charset=utf-8", "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & e.ToString(SaveOptions.DisableFormatting))
    End Function

    ' Images come from images/ beside the catalog, or else beside the program.
    Function Image(name As String) As Reply
        Dim f = Path.Combine(Path.GetDirectoryName(CatalogPath), "images", name)
        Return R(200, "image/jpeg", File.ReadAllBytes(If(File.Exists(f), f, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "images", name))))
    End Function

    Function Seasons(show As XElement) As IEnumerable(Of String)
        Return show.<ep>.Select(Function(e) e.@s).Distinct()
    End Function

    Function ArtPath(show As XElement, season As String) As String
        Return "/us/r30/tv/" & Norm(show.@name).Replace(" ", "-") & "-" & season & "/60x60-50.jpg"
    End Function

    Function Handle(method As String, target As String, host As String, body As String) As Reply
        Dim rest = target
        Dim m = Regex.Match(target, "^https?://([^/?]*)(.*)$", RegexOptions.IgnoreCase)
        If m.Success Then host = m.Groups(1).Value : rest = m.Groups(2).Value
        If Not rest.StartsWith("/") Then rest = "/" & rest
        Dim p = rest.Split("?"c)(0), lp = LCase(p), seg = lp.Trim("/"c).Split("/"c)
        Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        AddForm(q, rest.Substring(p.Length).TrimStart("?"c))
        AddForm(q, body)
        Dim g = Function(k As String) If(q.ContainsKey(k), q(k), "")
        Dim cat = XElement.Load(CatalogPath), shows = cat.<show>, movies = cat.<movie>
        Dim nf = R(404, "text/plain", "Not Found")

        If p = "/" AndAlso (method = "GET" OrElse method = "HEAD") Then Return R(200, "text/plain", "OK")
        If lp.StartsWith("/xbmccmds/xbmchttp/") Then
            ' Any command under this path, on any host, is only recorded and answered OK, whereas
            ' a real XBMC web server carries the command out and answers with its result.
            Record("xbmc", host & rest)
            Return R(200, "text/html", "<html><li>OK</html>")
        End If

        Select Case Regex.Replace(LCase(host), ":80$", "")
            Case "api.pushover.net"
                If lp <> "/1/messages.json" Then Return nf
                Record("pushover", g("message"))
                ' Only a missing token or message is refused: any token value passes, and the user
                ' key that the real Pushover API also requires is never asked for.
                Dim bad = If(g("token") = "", "token", If(g("message") = "", "message", "")), rq = Guid.NewGuid().ToString()
                If bad = "" Then Return Json(200, Obj("status", 1, "request", rq))
                Return Json(400, Obj(bad, "invalid", "errors", Arr({J(bad & " is invalid")}), "status", 0, "request", rq))

            Case "api.dvdxml.com"
                If lp <> "/lookup" Then Return nf
                Record("dvdxml", "discid=" & g("discid"))
                Return Xml("dvd", cat.<disc>.Where(Function(d) LCase(d.@id) = LCase(g("discid"))).Take(1).Select(Function(d) New XElement("title", d.@title)))

            Case "www.updatesite.example"
                If Not lp.EndsWith("/version.txt") Then Return nf
                Record("update", "version")
                Return R(200, "text/plain", cat.<update>.@version)

            Case "www.thetvdb.com", "thetvdb.com"
                If lp = "/api/getseries.php" Then
                    Dim want = Norm(g("seriesname"))
                    Return Xml("Data", shows.Where(Function(s) want <> "" AndAlso Norm(s.@name).Contains(want)).
                        OrderBy(Function(s) If(Norm(s.@name) = want, 0, 1)).Select(Function(s) X("Series", "seriesid", s.@id, "SeriesName", s.@name, "Overview", s.<overview>.Value)))
                End If
                If lp.StartsWith("/banners/") Then
                    Dim rel = lp.Substring(9)
                    Dim sh = shows.FirstOrDefault(Function(s) rel = "posters/" & s.@id & "-1.jpg" OrElse Seasons(s).Any(Function(n) rel = "seasons/" & s.@id & "-" & n & ".jpg"))
                    Return If(sh Is Nothing, nf, Image(sh.@image))
                End If
                If seg.Length < 5 OrElse seg(0) <> "api" OrElse seg(2) <> "series" Then Return nf
                Dim show = shows.FirstOrDefault(Function(s) s.@id = seg(3))
                If show Is Nothing Then Return nf
                Dim id = show.@id
                If seg.Length = 5 AndAlso seg(4) = "banners.xml" Then
                    Return Xml("Banners", Seasons(show).Select(Function(n) X("Banner", "id", id & n, "BannerPath", "seasons/" & id & "-" & n & ".jpg", "BannerType", "season", "Season", n)).
                        Concat({X("Banner", "id", id & "0", "BannerPath", "posters/" & id & "-1.jpg", "BannerType", "poster")}))
                End If
                If seg.Length = 5 AndAlso seg(4).EndsWith(".xml") Then
                    Return Xml("Data", {X("Series", "id", id, "SeriesName", show.@name, "Genre", Pipes(show.@genre), "ContentRating", show.@rating,
                        "Network", show.@network, "Actors", Pipes(show.@actors), "Overview", show.<overview>.Value)})
                End If
                If seg.Length <> 7 OrElse seg(4) <> "default" Then Return nf
                Dim ep = show.<ep>.FirstOrDefault(Function(e) Val(e.@s) = Val(seg(5)) AndAlso Val(e.@e) = Val(seg(6)))
                If ep Is Nothing Then Return nf
                Return Xml("Data", {X("Episode", "id", ep.@id, "SeasonNumber", ep.@s, "EpisodeNumber", ep.@e, "EpisodeName", ep.@name, "FirstAired", ep.@aired,
                    "Overview", ep.Value, "GuestStars", Pipes(ep.@guests), "Director", Pipes(ep.@director), "Writer", Pipes(ep.@writer))})

            Case "ax.itunes.apple.com"
                If lp <> "/webobjects/mzstoreservices.woa/wa/wssearch" Then Return nf
                ' Only a term ending in a season number of a show marked itunes can match, and at
                ' most one season comes back, whereas the real iTunes search returns any matching
                ' items, many at a time.
                Dim t = Regex.Match(g("term").Trim(), "^(.*?)\s*(\d+)$"), n = Val(t.Groups(2).Value).ToString()
                Dim sh = shows.FirstOrDefault(Function(s) t.Success AndAlso s.@itunes = "true" AndAlso Norm(s.@name) = Norm(t.Groups(1).Value) AndAlso Seasons(s).Contains(n))
                If sh Is Nothing Then Return Json(200, "{""resultCount"":0,""results"":[]}")
                Return Json(200, Obj("resultCount", 1, "results", Arr({Obj("wrapperType", "collection", "collectionType", "TV Season", "artistName", sh.@name,
                    "collectionName", sh.@name & ", Season " & n, "artworkUrl60", "http://a1.mzstatic.com" & ArtPath(sh, n))})))

            Case "a1.mzstatic.com"
                For Each s In shows.Where(Function(x) x.@itunes = "true")
                    If Seasons(s).Any(Function(n) lp = ArtPath(s, n) OrElse lp = ArtPath(s, n).Replace("60x60", "600x600")) Then Return Image(s.@image)
                Next
                Return nf

            Case "image.tmdb.org"
                ' seg(2), the size part of the image path, is ignored, so every size gets the same
                ' catalog image, whereas the TMDb image server scales the picture to the size
                ' asked for.
                Dim mv = movies.FirstOrDefault(Function(x) seg.Length = 4 AndAlso seg(0) = "t" AndAlso (LCase(x.@poster) = "/" & seg(3) OrElse LCase(x.@backdrop) = "/" & seg(3)))
                Return If(mv Is Nothing, nf, Image(mv.@image))

            Case "api.themoviedb.org"
                ' Any non-empty api_key is accepted, so this 401, which TMDb gives for a key it
                ' does not know, comes only when the key is missing.
                If g("api_key") = "" Then Return Json(401, "{""status_code"":7,""status_message"":""Invalid API key""}")
                If lp = "/3/search/movie" Then
                    Dim qs = g("query"), year = g("year"), yi = qs.IndexOf("&year=", StringComparison.OrdinalIgnoreCase)
                    If yi >= 0 Then year = qs.Substring(yi + 6) : qs = qs.Substring(0, yi)
                    Dim words = Norm(qs).Split(" "c).Where(Function(w) w <> "")
                    Dim hits = movies.Where(Function(x) words.Any() AndAlso words.All(Function(w) Norm(x.@title).Split(" "c).Contains(w)) AndAlso
                                                       (year.Trim() = "" OrElse x.@date.StartsWith(year.Trim() & "-"))).ToList()
                    ' All hits come back as page 1 and the page parameter is ignored, whereas TMDb
                    ' splits search results into pages of 20.
                    Return Json(200, Obj("page", 1, "results", Arr(hits.Select(Function(x) Obj("id", CInt(x.@id), "title", x.@title,
                        "original_title", x.@title, "release_date", x.@date, "poster_path", x.@poster, "backdrop_path", x.@backdrop,
                        "overview", x.<overview>.Value, "popularity", Val(x.@popularity)))), "total_results", hits.Count, "total_pages", If(hits.Any(), 1, 0)))
                End If
                Dim mv = movies.FirstOrDefault(Function(x) seg.Length > 2 AndAlso seg(0) = "3" AndAlso seg(1) = "movie" AndAlso (x.@id = seg(2) OrElse LCase(x.@imdb) = seg(2)))
                If mv Is Nothing Then Return Json(404, NoMovie)
                Dim id = CInt(mv.@id), sub1 = If(seg.Length = 4, seg(3), If(seg.Length = 3, "", "?"))
                If sub1 = "" Then Return Json(200, Obj("id", id, "imdb_id", mv.@imdb, "title", mv.@title, "original_title", mv.@title,
                    "overview", mv.<overview>.Value, "release_date", mv.@date, "poster_path", mv.@poster, "backdrop_path", mv.@backdrop,
                    "genres", Arr(mv.<genre>.Select(Function(x) Obj("id", CInt(x.@id), "name", x.@name)))))
                If sub1 = "releases" Then Return Json(200, Obj("id", id, "countries",
                    Arr(mv.<release>.Select(Function(x) Obj("iso_3166_1", x.@c, "certification", x.@cert, "release_date", x.@date)))))
                If sub1 = "casts" Then Return Json(200, Obj("id", id,
                    "cast", Arr(mv.<cast>.Select(Function(x, i) Obj("id", id * 10 + i, "name", x.@name, "character", x.@character, "order", i))),
                    "crew", Arr(mv.<crew>.Select(Function(x, i) Obj("id", id * 10 + 5 + i, "name", x.@name, "job", x.@job, "department", x.@dept)))))
                Return Json(404, NoMovie)
        End Select
        Return nf
    End Function
End Module
