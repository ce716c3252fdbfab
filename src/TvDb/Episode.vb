' Episode records are read from a local XML file at Settings.XmlDb, under
' Serier/TvDb/Episodes/item, and new ones are fetched from a remote XML API and appended to that
' file. GetNewEpisode downloads one episode, checks the local file for its id, fills the
' properties and calls CreateNew. CreateNew saves the item and then adds a Torrents record when
' none exists for that series, season and episode. Setting filename runs GetPicture, which
' downloads the image into a path relative to the current directory. Each method reloads the XML
' file, so the only state shared between calls is that file.
Imports System.IO
Imports System.Net
Imports System.Xml

Namespace TvDb
Public Class Episode

#Region " Public & Private funktioner "

    ''' <summary>
    ''' Loads the whole file on every call and returns the item whose id text equals EpisodeId, or
    ''' Nothing if there is none. SingleOrDefault throws if two items share the id. Text copied into
    ''' Integer properties is converted implicitly, so non-numeric text throws InvalidCastException.
    ''' </summary>
    Public Function GetById(ByVal EpisodeId As Integer) As Episode
        Dim XSet As XElement
        Dim AppSettings As Settings = New Settings
        ' An empty XNamespace gives names with no namespace, so only unqualified elements in the
        ' file will match.
        Dim XmlBase As XNamespace = ""
        Dim Data = XDocument.Load(AppSettings.XmlDb)
        XSet = (From T In Data.Elements(XmlBase + "Serier").Elements(XmlBase + "TvDb").Elements(XmlBase + "Episodes").Elements(XmlBase + "item")
                Where T.Elements(XmlBase + "id").Value = EpisodeId).SingleOrDefault

        Dim Episode As Episode = Nothing
        If XSet Is Nothing = False Then
            Episode = New Episode
            Episode.id = XSet.Elements(XmlBase + "id").Value
            Episode.Combined_episodenumber = XSet.Elements(XmlBase + "Combined_episodenumber").Value
            Episode.Combined_season = XSet.Elements(XmlBase + "Combined_season").Value
            Episode.DVD_chapter = XSet.Elements(XmlBase + "DVD_chapter").Value
            Episode.DVD_discid = XSet.Elements(XmlBase + "DVD_discid").Value
            Episode.DVD_episodenumber = XSet.Elements(XmlBase + "DVD_episodenumber").Value
            Episode.DVD_season = XSet.Elements(XmlBase + "DVD_season").Value
            Episode.Director = XSet.Elements(XmlBase + "Director").Value
            Episode.EpImgFlag = XSet.Elements(XmlBase + "EpImgFlag").Value
            Episode.EpisodeName = XSet.Elements(XmlBase + "EpisodeName").Value
            Episode.EpisodeNumber = XSet.Elements(XmlBase + "EpisodeNumber").Value
            ' The IsDate guard leaves FirstAired at the default Date when the text is empty or
            ' cannot be parsed, rather than failing the conversion.
            If IsDate(XSet.Elements(XmlBase + "FirstAired").Value) Then Episode.FirstAired = XSet.Elements(XmlBase + "FirstAired").Value
            Episode.GuestStars = XSet.Elements(XmlBase + "GuestStars").Value
            Episode.IMDB_ID = XSet.Elements(XmlBase + "IMDB_ID").Value
            Episode.Language = XSet.Elements(XmlBase + "Language").Value
            Episode.Overview = XSet.Elements(XmlBase + "Overview").Value
            Episode.ProductionCode = XSet.Elements(XmlBase + "ProductionCode").Value
            Episode.Rating = XSet.Elements(XmlBase + "Rating").Value
            Episode.SeasonNumber = XSet.Elements(XmlBase + "SeasonNumber").Value
            Episode.Writer = XSet.Elements(XmlBase + "Writer").Value
            Episode.absolute_number = XSet.Elements(XmlBase + "absolute_number").Value
            Episode.filename = XSet.Elements(XmlBase + "filename").Value
            Episode.lastupdated = XSet.Elements(XmlBase + "lastupdated").Value
            Episode.seasonid = XSet.Elements(XmlBase + "seasonid").Value
            Episode.seriesid = XSet.Elements(XmlBase + "seriesid").Value
        End If
        Return Episode
    End Function

    ''' <summary>
    ''' Uses the same mapping as GetById but matches on series id, season number and episode number
    ''' together. Because it uses And rather than AndAlso, all three comparisons run for each item.
    ''' Duplicates of the same triple make SingleOrDefault throw.
    ''' </summary>
    Public Function GetEpisode(ByVal SerieId As Integer, ByVal Sesong As Integer, ByVal Episod As Integer) As Episode
        Dim XSet As XElement
        Dim AppSettings As Settings = New Settings
        Dim XmlBase As XNamespace = ""
        Dim Data = XDocument.Load(AppSettings.XmlDb)

        XSet = (From T In Data.Elements(XmlBase + "Serier").Elements(XmlBase + "TvDb").Elements(XmlBase + "Episodes").Elements(XmlBase + "item")
                Where T.Elements(XmlBase + "seriesid").Value = SerieId And T.Elements(XmlBase + "SeasonNumber").Value = Sesong And T.Elements(XmlBase + "EpisodeNumber").Value = Episod).SingleOrDefault

        Dim Episode As Episode = Nothing
        If XSet IsNot Nothing Then
            Episode = New Episode
            Episode.id = XSet.Elements(XmlBase + "id").Value
            Episode.Combined_episodenumber = XSet.Elements(XmlBase + "Combined_episodenumber").Value
            Episode.Combined_season = XSet.Elements(XmlBase + "Combined_season").Value
            Episode.DVD_chapter = XSet.Elements(XmlBase + "DVD_chapter").Value
            Episode.DVD_discid = XSet.Elements(XmlBase + "DVD_discid").Value
            Episode.DVD_episodenumber = XSet.Elements(XmlBase + "DVD_episodenumber").Value
            Episode.DVD_season = XSet.Elements(XmlBase + "DVD_season").Value
            Episode.Director = XSet.Elements(XmlBase + "Director").Value
            Episode.EpImgFlag = XSet.Elements(XmlBase + "EpImgFlag").Value
            Episode.EpisodeName = XSet.Elements(XmlBase + "EpisodeName").Value
            Episode.EpisodeNumber = XSet.Elements(XmlBase + "EpisodeNumber").Value
            If IsDate(XSet.Elements(XmlBase + "FirstAired").Value) Then Episode.FirstAired = XSet.Elements(XmlBase + "FirstAired").Value
            Episode.GuestStars = XSet.Elements(XmlBase + "GuestStars").Value
            Episode.IMDB_ID = XSet.Elements(XmlBase + "IMDB_ID").Value
            Episode.Language = XSet.Elements(XmlBase + "Language").Value
            Episode.Overview = XSet.Elements(XmlBase + "Overview").Value
            Episode.ProductionCode = XSet.Elements(XmlBase + "ProductionCode").Value
            Episode.Rating = XSet.Elements(XmlBase + "Rating").Value
            Episode.SeasonNumber = XSet.Elements(XmlBase + "SeasonNumber").Value
            Episode.Writer = XSet.Elements(XmlBase + "Writer").Value
            Episode.absolute_number = XSet.Elements(XmlBase + "absolute_number").Value
            Episode.filename = XSet.Elements(XmlBase + "filename").Value
            Episode.lastupdated = XSet.Elements(XmlBase + "lastupdated").Value
            Episode.seasonid = XSet.Elements(XmlBase + "seasonid").Value
            Episode.seriesid = XSet.Elements(XmlBase + "seriesid").Value
        End If
        Return Episode
    End Function

    ''' <summary>
    ''' Builds the URL as mirror path, "/api/", key, "/series/", series, "/default/", season, "/",
    ''' episode, "/", language, ".xml". For example, series 5, season 2 and episode 3 give
    ''' ".../series/5/default/2/3/&lt;language&gt;.xml". Returns Nothing only when the download or
    ''' the parse fails. If nothing matches, or the episode already exists locally, it returns an
    ''' Episode with all default values (id 0) and writes nothing.
    ''' </summary>
    Public Function GetNewEpisode(ByVal SerieId As Integer, ByVal Sesong As Integer, ByVal Episod As Integer) As Episode
        Dim Settings As New Settings
        Dim m As New Mirror
        Dim ApiUrl As String = m.GetMirrors.MirrorPath & "/api/" & Settings.ApiKey & "/series/" & SerieId & "/default/" & Sesong & "/" & Episod & "/" & Settings.Language & ".xml"

        Dim Data As XDocument = Nothing
        Try
            ' With DtdProcessing.Prohibit, a response that contains a DTD raises an exception
            ' while loading, and the Catch turns that into a Nothing result.
            Dim ReaderSettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .IgnoreWhitespace = True}
            Using Reader As XmlReader = XmlReader.Create(ApiUrl, ReaderSettings)
                Data = XDocument.Load(Reader)
            End Using
        Catch ex As Exception
            Data = Nothing
        End Try

        If Data IsNot Nothing Then
            ' Keeps only Episode elements whose seriesid matches the requested series. This query
            ' is outside the Try, so a response with more than one match makes SingleOrDefault
            ' throw to the caller.
            Dim xEp = (From T In Data.Elements("Data").Elements("Episode") Where T.Elements("seriesid").Value = SerieId).SingleOrDefault
            Dim Episode As Episode = New Episode

            If xEp IsNot Nothing Then
                Dim XmlData As XDocument = XDocument.Load(Settings.XmlDb)
                ' Looks up the downloaded id in the local file so an episode is written only once.
                ' Both ids are compared as text here.
                Dim ExistsInDb = (From T In XmlData.Elements("Serier").Elements("TvDb").Elements("Episodes").Elements("item") Where T.Elements("id").Value = xEp.Elements("id").Value).SingleOrDefault
                If ExistsInDb Is Nothing Then
                    Episode.id = xEp.Elements("id").Value
                    Episode.Combined_episodenumber = xEp.Elements("Combined_episodenumber").Value
                    Episode.Combined_season = xEp.Elements("Combined_season").Value
                    Episode.DVD_chapter = xEp.Elements("DVD_chapter").Value
                    Episode.DVD_discid = xEp.Elements("DVD_discid").Value
                    Episode.DVD_episodenumber = xEp.Elements("DVD_episodenumber").Value
                    Episode.DVD_season = xEp.Elements("DVD_season").Value
                    Episode.Director = xEp.Elements("Director").Value
                    ' An empty or non-numeric flag becomes 0, because assigning such text to the
                    ' Integer property would throw.
                    If IsNumeric(xEp.Elements("EpImgFlag").Value) Then
                        Episode.EpImgFlag = xEp.Elements("EpImgFlag").Value
                    Else
                        Episode.EpImgFlag = 0
                    End If
                    Episode.EpisodeName = xEp.Elements("EpisodeName").Value
                    Episode.EpisodeNumber = xEp.Elements("EpisodeNumber").Value
                    If IsDate(xEp.Elements("FirstAired").Value) Then Episode.FirstAired = xEp.Elements("FirstAired").Value
                    Episode.GuestStars = xEp.Elements("GuestStars").Value
                    Episode.IMDB_ID = xEp.Elements("IMDB_ID").Value
                    Episode.Language = xEp.Elements("Language").Value
                    Episode.Overview = xEp.Elements("Overview").Value
                    Episode.ProductionCode = xEp.Elements("ProductionCode").Value
                    ' An empty Rating becomes 0.0. Any other text is converted implicitly and
                    ' throws if it is not numeric.
                    If xEp.Elements("Rating").Value <> "" Then
                        Episode.Rating = xEp.Elements("Rating").Value
                    Else
                        Episode.Rating = 0.0
                    End If
                    Episode.SeasonNumber = xEp.Elements("SeasonNumber").Value
                    Episode.Writer = xEp.Elements("Writer").Value
                    Episode.absolute_number = xEp.Elements("absolute_number").Value
                    ' Assigning filename runs GetPicture through the setter, so the image is
                    ' downloaded before the record is saved. A download error stops the method
                    ' before CreateNew runs.
                    Episode.filename = xEp.Elements("filename").Value
                    Episode.lastupdated = xEp.Elements("lastupdated").Value
                    Episode.seasonid = xEp.Elements("seasonid").Value
                    Episode.seriesid = xEp.Elements("seriesid").Value
                    ' Persists the filled episode and possibly creates its torrent entry. Nothing
                    ' is written when the id was already present.
                    Episode.CreateNew()
                End If
            End If

            ' Still reached when no matching episode was found or the id already existed; the
            ' returned object then holds only defaults.
            Return Episode
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Appends this episode as an item under the first Serier/TvDb/Episodes path and saves the
    ''' whole document back to Settings.XmlDb. It does no duplicate check of its own, since
    ''' GetNewEpisode does that before calling it. If any of those elements is missing, ThisSerie is
    ''' Nothing and Add throws.
    ''' </summary>
    Public Sub CreateNew()
        Dim Settings As New Settings
        Dim xData As XDocument = XDocument.Load(Settings.XmlDb)
        Dim ThisSerie = xData.Elements("Serier").ElementAtOrDefault(0).Elements("TvDb").ElementAtOrDefault(0).Elements("Episodes").ElementAtOrDefault(0)

        ' The child order here differs from the order the readers use, but GetById and GetEpisode
        ' look children up by name, so the order does not matter. FirstAired is written even when
        ' it still holds the default Date.
        ThisSerie.Add(New XElement("item",
                            New XElement("id", Me.id),
                            New XElement("seriesid", Me.seriesid),
                            New XElement("SeasonNumber", Me.SeasonNumber),
                            New XElement("EpisodeNumber", Me.EpisodeNumber),
                            New XElement("EpisodeName", Me.EpisodeName),
                            New XElement("FirstAired", Me.FirstAired),
                            New XElement("IMDB_ID", Me.IMDB_ID),
                            New XElement("Language", Me.Language),
                            New XElement("Rating", Me.Rating),
                            New XElement("lastupdated", Me.lastupdated),
                            New XElement("Overview", Me.Overview),
                            New XElement("filename", Me.filename),
                            New XElement("Director", Me.Director),
                            New XElement("GuestStars", Me.GuestStars),
                            New XElement("Writer", Me.Writer),
                            New XElement("Combined_episodenumber", Me.Combined_episodenumber),
                            New XElement("Combined_season", Me.Combined_season),
                            New XElement("DVD_chapter", Me.DVD_chapter),
                            New XElement("DVD_discid", Me.DVD_discid),
                            New XElement("DVD_episodenumber", Me.DVD_episodenumber),
                            New XElement("DVD_season", Me.DVD_season),
                            New XElement("EpImgFlag", Me.EpImgFlag),
                            New XElement("ProductionCode", Me.ProductionCode),
                            New XElement("absolute_number", Me.absolute_number),
                            New XElement("seasonid", Me.seasonid)))

        ' The save comes before the torrent step, so the episode stays in the file even if
        ' creating the Torrents record fails.
        xData.Save(Settings.XmlDb)

        ' Episodes with season 0 or episode 0 get no torrent record. Both comparisons are
        ' evaluated because And is used.
        If Me.SeasonNumber <> 0 And Me.EpisodeNumber <> 0 Then
            Dim t As Torrents = New Torrents()
            ' A returned SerieId of 0 is treated as meaning there is no torrent record yet for
            ' this series, season and episode.
            If t.GetEpisod(Me.seriesid, Me.SeasonNumber, Me.EpisodeNumber).SerieId = 0 Then
                t.EpisodId = Me.id
                t.Antal = 0
                t.Downloaded = False
                t.Episod = Me.EpisodeNumber
                t.Sesong = Me.SeasonNumber
                t.Skapad = Date.Now
                t.SerieId = Me.seriesid
                ' Uppdaterad is set one day after FirstAired, so an episode first aired on day D
                ' gets D plus one day. When FirstAired was never set, this adds a day to the
                ' default Date.
                t.Uppdaterad = DateAdd("d", 1, Me.FirstAired)
                t.Url = ""
                t.CreateNew()
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Backing field for filename, needed so the setter can run GetPicture before storing the
    ''' value.
    ''' </summary>
    Private _filename As String

    Public Property id As Integer
    Public Property Combined_episodenumber As Integer
    Public Property Combined_season As Integer
    Public Property DVD_chapter As String
    Public Property DVD_discid As String
    Public Property DVD_episodenumber As String
    Public Property DVD_season As String
    Public Property Director As String
    Public Property EpImgFlag As Integer
    Public Property EpisodeName As String
    Public Property EpisodeNumber As Integer
    Public Property FirstAired As Date
    Public Property GuestStars As String
    Public Property IMDB_ID As String
    Public Property Language As String
    Public Property Overview As String
    Public Property ProductionCode As String
    Public Property Rating As Double
    Public Property SeasonNumber As Integer
    Public Property Writer As String
    Public Property absolute_number As String
    Public Property filename As String
        Get
            Return _filename
        End Get
        Set(ByVal value As String)
            ' An empty string skips the download. The value is still stored when GetPicture
            ' returns early, but an exception from the download leaves _filename unchanged.
            If value <> "" Then GetPicture(value)
            _filename = value
        End Set
    End Property
    Public Property lastupdated As String
    Public Property seasonid As Integer
    Public Property seriesid As Integer

    ''' <summary>
    ''' Resolves Value against the current working directory and checks that the result stays under
    ''' it. The trailing separator stops a sibling folder such as "app2" from passing a prefix test
    ''' against "app". Values like "..\x.jpg" resolve above the base and return False. A rooted
    ''' Value replaces the base in Path.Combine, so it passes only if it already points inside the
    ''' base. The comparison ignores case.
    ''' </summary>
    Private Shared Function IsInsideCurrentFolder(ByVal Value As String) As Boolean
        Dim BaseDir As String = Path.GetFullPath(Directory.GetCurrentDirectory())
        If Not BaseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then BaseDir &= Path.DirectorySeparatorChar
        Dim FullPath As String = Path.GetFullPath(Path.Combine(BaseDir, Value))
        Return FullPath.StartsWith(BaseDir, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns silently for paths outside the current folder. It downloads only when no file exists
    ''' at Value, which is resolved relative to the current directory, so an image is fetched at
    ''' most once per path. The banners URL is the fixed prefix followed by Value unchanged, and the
    ''' decoded image is saved back to that same relative path.
    ''' </summary>
    Private Sub GetPicture(ByVal Value As String)
        If Not IsInsideCurrentFolder(Value) Then Exit Sub
        If Not File.Exists(Value) Then
            Dim Url As String = "http://thetvdb.com/banners/" & Value
            Dim Request As WebRequest = WebRequest.Create(Url)
            Using Response As WebResponse = Request.GetResponse()
                Dim Img As Image = Image.FromStream(Response.GetResponseStream)
                ' Value.Replace(ImageName, "") removes the file name to leave the folder part, so
                ' "episodes/80348/1.jpg" gives "episodes/80348/".
                Dim ImageName As String = Path.GetFileName(Value)

                ' Creates the local folder part of the name, if it has one, before saving, since
                ' Image.Save needs the folder to exist.
                If Value <> ImageName AndAlso Not Directory.Exists(Value.Replace(ImageName, "")) Then Directory.CreateDirectory(Value.Replace(ImageName, ""))
                Img.Save(Value)
                ' The image is disposed after saving, and the Using block closes the response
                ' stream afterwards.
                Img.Dispose()
            End Using
        End If
    End Sub
End Class
End Namespace
