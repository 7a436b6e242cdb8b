' Stand-in for the WatTmdb library (TMDb v3 client): only the members ConverTag calls.
' Asks http://api.themoviedb.org/3/ with WebClient and maps the JSON with Newtonsoft.Json.
Imports System.Collections.Generic
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Namespace WatTmdb.V3

    Public Class Tmdb
        Private Const Base As String = "http://api.themoviedb.org/3/"
        Private ReadOnly apiKey As String

        Public Sub New(apiKey As String)
            Me.apiKey = apiKey
        End Sub

        ' The caller may append extra parameters to the query ("the matrix &year=1999"):
        ' each "&name=" starts a parameter of its own; the rest is escaped (spaces -> %20).
        Private Shared Function EncodeQuery(query As String) As String
            Dim parts = Regex.Split(If(query, ""), "&(?=\w+=)")
            Dim sb As New StringBuilder(Uri.EscapeDataString(parts(0)))
            For i = 1 To parts.Length - 1
                Dim kv = parts(i).Split(New Char() {"="c}, 2)
                sb.Append("&").Append(kv(0)).Append("=").Append(Uri.EscapeDataString(kv(1)))
            Next
            Return sb.ToString()
        End Function

        Private Function SearchMovieUrl(query As String, page As Integer) As String
            Return Base & "search/movie?api_key=" & apiKey & "&query=" & EncodeQuery(query) & "&page=" & page
        End Function

        Private Function MovieUrl(id As Object, Optional suffix As String = "") As String
            Return Base & "movie/" & Uri.EscapeDataString(CStr(id)) & suffix & "?api_key=" & apiKey
        End Function

        Private Shared Function GetJson(Of T)(url As String) As T
            Using wc As New WebClient()
                wc.Encoding = Encoding.UTF8
                Dim settings As New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None}
                Return JsonConvert.DeserializeObject(Of T)(wc.DownloadString(url), settings)
            End Using
        End Function

        Public Function searchmovie(query As String, page As Integer) As MovieSearch
            Return GetJson(Of MovieSearch)(SearchMovieUrl(query, page))
        End Function

        Public Function getmoviebyimdb(imdbId As String) As Movie
            Return GetJson(Of Movie)(MovieUrl(imdbId))
        End Function

        Public Function getmovieinfo(id As Object) As Movie
            Return GetJson(Of Movie)(MovieUrl(id))
        End Function

        Public Function getmoviereleases(id As Object) As MovieReleases
            Return GetJson(Of MovieReleases)(MovieUrl(id, "/releases"))
        End Function

        Public Function getmoviecast(id As Object) As MovieCasts
            Return GetJson(Of MovieCasts)(MovieUrl(id, "/casts"))
        End Function
    End Class

    Public Class MovieSearch
        Public total_results As Integer
        Public results As New List(Of Movie)
    End Class

    Public Class Movie
        Public id As Integer
        Public title, original_title, release_date, poster_path, overview As String
        Public genres As New List(Of Named)
    End Class

    Public Class Named
        Public name As String
    End Class

    Public Class MovieReleases
        Public countries As New List(Of Country)
    End Class

    Public Class Country
        Public iso_3166_1, certification As String
    End Class

    Public Class MovieCasts
        Public cast As New List(Of Person)
        Public crew As New List(Of Person)
    End Class

    Public Class Person
        Public name, job As String
    End Class

End Namespace
