' Stand-in for the hosts this machine cannot reach: TheTVDB's XML API (www.thetvdb.com), its
' picture server (thetvdb.com/banners) and the torrent site's RSS feeds (www.torrentz.com).
' The program reaches it through http_proxy=http://127.0.0.1:PORT, so no host name in src/
' changes. It answers from catalogue.xml beside it, or the file named by its second argument.
' feed_tv holds the catalogue's torrents with feed="tv", feed_movies those with feed="movies",
' and the general feed every torrent, whatever its feed attribute.
' Usage: mono StubServer.exe PORT [catalogue.xml]
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net

Module StubServer
    Dim Catalogue As XElement

    Sub Main(ByVal args() As String)
        Catalogue = XElement.Load(If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue.xml")))
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://*:" & args(0) & "/")
        Listener.Start()
        Console.WriteLine("StubServer listening on port " & args(0))
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Try
                Answer(Context.Request, Context.Response)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Context.Response.StatusCode = 500
            End Try
            Context.Response.Close()
        Loop
    End Sub

    Sub Answer(ByVal Request As HttpListenerRequest, ByVal Response As HttpListenerResponse)
        Console.WriteLine(Request.Url.ToString)
        Dim Parts() As String = Request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim Last As String = Parts(Parts.Length - 1)
        Dim Lang As String = Path.GetFileNameWithoutExtension(Last)
        Dim Reply As XElement = Nothing
        If Request.Url.Host = "thetvdb.com" AndAlso Parts(0) = "banners" Then
            ' A plain grey picture for any banner, fanart or episode image.
            Response.ContentType = "image/png"
            Using Picture As New Bitmap(2, 2), Painter As Graphics = Graphics.FromImage(Picture)
                Painter.Clear(Color.SlateGray)
                Picture.Save(Response.OutputStream, ImageFormat.Png)
            End Using
            Return
        ElseIf Request.Url.Host = "www.torrentz.com" AndAlso Parts.Length = 1 Then
            Select Case Last
                Case "feed_tv" : Reply = Feed("tv", Request.QueryString("q"))
                Case "feed" : Reply = Feed(Nothing, Request.QueryString("q"))
                Case "feed_movies" : Reply = Feed("movies", Request.QueryString("q"))
            End Select
        ElseIf Request.Url.Host = "www.thetvdb.com" AndAlso Parts(0) = "api" Then
            If Last = "mirrors.xml" Then
                Reply = <Mirrors><Mirror><id>1</id><mirrorpath>http://www.thetvdb.com</mirrorpath><typemask>7</typemask></Mirror></Mirrors>
            ElseIf Last = "languages.xml" Then
                Reply = <Languages><%= From L In Catalogue.<Language> Select <Language><name><%= L.@name %></name><abbreviation><%= L.@abbreviation %></abbreviation><id><%= L.@id %></id></Language> %></Languages>
            ElseIf Last = "GetSeries.php" Then
                Dim Name As String = Request.QueryString("seriesname").ToLower
                Reply = <Data><%= From S In Catalogue.<Series> Where S.@SeriesName.ToLower.Contains(Name)
                                  Select Record("Series", "seriesid id language SeriesName banner Overview FirstAired IMDB_ID zap2it_id", S, Derived(S, Request.QueryString("language"))) %></Data>
            ElseIf Parts.Length >= 6 AndAlso Parts(2) = "series" Then
                Dim Serie As XElement = (From S In Catalogue.<Series> Where S.@id = Parts(3)).FirstOrDefault
                If Serie IsNot Nothing AndAlso Parts(4) = "all" Then
                    Reply = <Data><%= Record("Series", "id Actors Airs_DayOfWeek Airs_Time ContentRating FirstAired Genre IMDB_ID Language Network Overview Rating Runtime SeriesID SeriesName Status banner fanart lastupdated zap2it_id", Serie, Derived(Serie, Lang)) %>
                                  <%= From E In Serie.<Episode> Select Episode(E, Lang) %></Data>
                ElseIf Serie IsNot Nothing AndAlso Parts(4) = "default" AndAlso Parts.Length = 8 Then
                    Reply = <Data><%= From E In Serie.<Episode> Where E.@SeasonNumber = Parts(5) AndAlso E.@EpisodeNumber = Parts(6) Select Episode(E, Lang) %></Data>
                End If
            End If
        End If
        If Reply Is Nothing Then
            Response.StatusCode = 404
        Else
            Response.ContentType = "text/xml"
            Reply.Save(Response.OutputStream)
        End If
    End Sub

    ' Every torrent of the catalogue of the feed's kind (the general feed: of every kind) whose
    ' title holds each word of the query.
    Function Feed(ByVal Kind As String, ByVal Query As String) As XElement
        Dim Words() As String = If(Query, "").ToLower.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return <rss version="2.0"><channel><title>torrentz</title>
                   <%= From T In Catalogue.<Torrent> Where (Kind Is Nothing OrElse T.@feed = Kind) AndAlso Words.All(Function(W) T.@title.ToLower.Contains(W))
                       Select <item><title><%= T.@title %></title><guid>http://www.torrentz.com/<%= T.@hash %></guid><pubDate><%= T.@pubDate %></pubDate></item> %>
               </channel></rss>
    End Function

    Function Episode(ByVal E As XElement, ByVal Lang As String) As XElement
        Dim SerieId As String = E.Parent.@id
        Return Record("Episode", "id seriesid SeasonNumber EpisodeNumber EpisodeName FirstAired Overview filename Combined_episodenumber Combined_season seasonid EpImgFlag Rating Language lastupdated Director Writer GuestStars DVD_chapter DVD_discid DVD_episodenumber DVD_season IMDB_ID ProductionCode absolute_number",
                      E, <d seriesid=<%= SerieId %> Language=<%= Lang %> filename=<%= "episodes/" & SerieId & "/" & E.@id & ".jpg" %>
                             Combined_episodenumber=<%= E.@EpisodeNumber %> Combined_season=<%= E.@SeasonNumber %> seasonid=<%= SerieId & E.@SeasonNumber %>/>)
    End Function

    ' The values a series record takes from its id and the language asked for.
    Function Derived(ByVal S As XElement, ByVal Lang As String) As XElement
        Return <d seriesid=<%= S.@id %> SeriesID=<%= S.@id %> language=<%= Lang %> Language=<%= Lang %>
                   banner=<%= "graphical/" & S.@id & "-g.jpg" %> fanart=<%= "fanart/original/" & S.@id & "-1.jpg" %>/>
    End Function

    ' An element per name, valued from the first source that has that attribute, else empty.
    Function Record(ByVal Tag As String, ByVal Names As String, ByVal ParamArray Sources() As XElement) As XElement
        Return New XElement(Tag, From Name In Names.Split(" "c)
                                 Select New XElement(Name, If((From S In Sources Where S.Attribute(Name) IsNot Nothing Select S.Attribute(Name).Value).FirstOrDefault, "")))
    End Function
End Module
