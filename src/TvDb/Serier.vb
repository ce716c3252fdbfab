Imports System.Xml
Imports System.IO
Imports System.Net
Imports System.Drawing
Namespace TvDb


    ''' <summary>
    ''' In-memory record of one TV series that also loads, searches, appends and removes series
    ''' items in the XML file named by Settings.XmlDb. The file nests series as
    ''' Serier/TvDb/Serier/item and episodes as Serier/TvDb/Episodes/item. Setting banner or fanart
    ''' to a non-empty value can download an image, so filling an object is not free of network and
    ''' disk side effects.
    ''' </summary>
    Public Class Serier
        ''' <summary>
        ''' Backing fields for banner and fanart, which need custom setters so that assigning a path
        ''' also fetches the picture.
        ''' </summary>
        Private _banner As String
        Private _fanart As String

        ''' <summary>
        ''' Re-reads the whole XML file on every call and maps each stored series item to a new
        ''' Serier, in file order. Nothing is cached between calls.
        ''' </summary>
        Public Function GetAll() As List(Of Serier)
            Dim Setting As New Settings
            Dim doc As XDocument = XDocument.Load(Setting.XmlDb)

            ' Walks the fixed element path from the root to the series items. Each Elements step
            ' yields nothing when a level is absent, so a file missing any level gives an empty
            ' list instead of an error.
            Dim Series = From xe In _
            doc.Elements("Serier") _
           .Elements("TvDb") _
           .Elements("Serier") _
           .Elements("item")
            Dim Serierlist As New List(Of Serier)
         
            ' On an empty file section the loop is skipped and the empty list is returned, never
            ' Nothing.
            If Series.Count <> 0 Then
                For Each element In Series
                    Dim Serier As New Serier

                    ' Elements(...).Value returns the text of the first matching child, or Nothing
                    ' when the child is absent. Integer and Date properties receive that string
                    ' through VB's implicit conversion.
                    Serier.id = element.Elements("id").Value
                    Serier.Actors = element.Elements("Actors").Value
                    Serier.Airs_DayOfWeek = element.Elements("Airs_DayOfWeek").Value
                    Serier.Airs_Time = element.Elements("Airs_Time").Value
                    Serier.ContentRating = element.Elements("ContentRating").Value
                    Serier.FirstAired = element.Elements("FirstAired").Value
                    Serier.Genre = element.Elements("Genre").Value
                    Serier.IMDB_ID = element.Elements("IMDB_ID").Value
                    Serier.Language = element.Elements("Language").Value
                    Serier.Network = element.Elements("Network").Value
                    Serier.Overview = element.Elements("Overview").Value
                    Serier.Rating = element.Elements("Rating").Value
                    Serier.Runtime = element.Elements("Runtime").Value
                    Serier.SeriesID = element.Elements("SeriesID").Value
                    Serier.SeriesName = element.Elements("SeriesName").Value
                    Serier.Status = element.Elements("Status").Value
                    ' Assigning banner and fanart runs their setters. Any referenced image not yet
                    ' on disk is downloaded here, so listing series can hit the network once per
                    ' missing picture.
                    Serier.banner = element.Elements("banner").Value
                    Serier.fanart = element.Elements("fanart").Value
                    Serier.lastupdated = element.Elements("lastupdated").Value
                    Serier.zap2it_id = element.Elements("zap2it_id").Value

                    ' A fresh Serier is built per item, so the returned objects share no state
                    ' with each other or with the XML document.
                    Serierlist.Add(Serier)
                Next
            End If

            Return Serierlist
        End Function
        ''' <summary>
        ''' Returns the first stored series whose SeriesID child equals the argument, after
        ''' converting the stored text for the comparison.
        ''' </summary>
        Public Function GetById(ByVal SeriesID As Integer) As Serier
            Dim Setting As New Settings
            Dim doc As XDocument = XDocument.Load(Setting.XmlDb)

            Dim Series = (From xe In _
           doc.Elements("Serier") _
          .Elements("TvDb") _
          .Elements("Serier") _
          .Elements("item") _
          Where xe.Elements("SeriesID").Value = SeriesID _
          Select xe).FirstOrDefault
            ' When nothing matches, the caller still gets a new, unfilled Serier rather than
            ' Nothing. Its id and SeriesID stay 0 and its strings stay Nothing, which is how a
            ' miss can be detected.
            Dim Serie As New Serier
            If Series Is Nothing = False Then
                Serie.id = Series.Elements("id").Value
                Serie.Actors = Series.Elements("Actors").Value
                Serie.Airs_DayOfWeek = Series.Elements("Airs_DayOfWeek").Value
                Serie.Airs_Time = Series.Elements("Airs_Time").Value
                Serie.ContentRating = Series.Elements("ContentRating").Value
                Serie.FirstAired = Series.Elements("FirstAired").Value
                Serie.Genre = Series.Elements("Genre").Value
                Serie.IMDB_ID = Series.Elements("IMDB_ID").Value
                Serie.Language = Series.Elements("Language").Value
                Serie.Network = Series.Elements("Network").Value
                Serie.Overview = Series.Elements("Overview").Value
                Serie.Rating = Series.Elements("Rating").Value
                Serie.Runtime = Series.Elements("Runtime").Value
                Serie.SeriesID = Series.Elements("SeriesID").Value
                Serie.SeriesName = Series.Elements("SeriesName").Value
                Serie.Status = Series.Elements("Status").Value
                Serie.banner = Series.Elements("banner").Value
                Serie.fanart = Series.Elements("fanart").Value
                Serie.lastupdated = Series.Elements("lastupdated").Value
                Serie.zap2it_id = Series.Elements("zap2it_id").Value
            End If
            Return Serie
        End Function
        ''' <summary>
        ''' Same mapping as GetById, but matches on SeriesName.
        ''' </summary>
        Public Function GetByTitel(ByVal SerieTitel As String) As Serier
            Dim Setting As New Settings
            Dim doc As XDocument = XDocument.Load(Setting.XmlDb)

            ' Both sides are lower-cased, so "Lost" and "LOST" match. Only the first match in file
            ' order is returned.
            Dim Series = (From xe In _
           doc.Elements("Serier") _
          .Elements("TvDb") _
          .Elements("Serier") _
          .Elements("item") _
          Where xe.Elements("SeriesName").Value.ToLower = SerieTitel.ToLower _
          Select xe).FirstOrDefault
            Dim Serie As New Serier
            If Series Is Nothing = False Then
                Serie.id = Series.Elements("id").Value
                Serie.Actors = Series.Elements("Actors").Value
                Serie.Airs_DayOfWeek = Series.Elements("Airs_DayOfWeek").Value
                Serie.Airs_Time = Series.Elements("Airs_Time").Value
                Serie.ContentRating = Series.Elements("ContentRating").Value
                Serie.FirstAired = Series.Elements("FirstAired").Value
                Serie.Genre = Series.Elements("Genre").Value
                Serie.IMDB_ID = Series.Elements("IMDB_ID").Value
                Serie.Language = Series.Elements("Language").Value
                Serie.Network = Series.Elements("Network").Value
                Serie.Overview = Series.Elements("Overview").Value
                Serie.Rating = Series.Elements("Rating").Value
                Serie.Runtime = Series.Elements("Runtime").Value
                Serie.SeriesID = Series.Elements("SeriesID").Value
                Serie.SeriesName = Series.Elements("SeriesName").Value
                Serie.Status = Series.Elements("Status").Value
                Serie.banner = Series.Elements("banner").Value
                Serie.fanart = Series.Elements("fanart").Value
                Serie.lastupdated = Series.Elements("lastupdated").Value
                Serie.zap2it_id = Series.Elements("zap2it_id").Value
            End If
            Return Serie
        End Function
        ''' <summary>
        ''' Looks a title up on the remote series service and, if it is not already stored, saves it
        ''' with its episodes. It picks one search hit, fills the object from it, then loads the
        ''' full record and overwrites the fields from that. Episodes not yet stored are appended
        ''' one by one before the series itself is appended. On no usable hit, or if the series is
        ''' already stored, it returns an empty Serier without writing anything.
        ''' </summary>
        Public Function GetNewSerie(ByVal SerieTitel As String) As Serier
            Dim Setting As New Settings
            Dim TvdbMirror As New Mirror
            ' The mirror base comes from Mirror.GetMirrors. The title is percent-encoded so spaces
            ' and ampersands cannot break the query string.
            Dim url As String = TvdbMirror.GetMirrors.MirrorPath & "/api/GetSeries.php?seriesname=" & Uri.EscapeDataString(SerieTitel) & "&language=" & Setting.Language
            Dim doc As XDocument = XDocument.Load(url)
            ' Keeps only hits whose name equals the requested title, ignoring case. Partial
            ' matches returned by the search are dropped.
            Dim BestLanguage = From xe In doc.Elements("Data").Elements("Series") Where xe.Elements("SeriesName").Value.ToLower = SerieTitel.ToLower Select xe

            Dim newserier As New Serier
            Dim LanguageSeries As XElement = Nothing
            ' With several exact-name hits, one is taken only if exactly one of them has the
            ' configured language. For example, hits in "en" and "nl" with language "nl" pick the
            ' "nl" one. Two "nl" hits, or none, leave no choice, and the method returns an empty
            ' Serier.
            If BestLanguage.Count > 1 Then
                If BestLanguage.Where(Function(x) x.Elements("language").Value = Setting.Language).Count = 1 Then
                    LanguageSeries = BestLanguage.Where(Function(x) x.Elements("language").Value = Setting.Language).SingleOrDefault
                Else
                    LanguageSeries = Nothing
                End If
            Else
                ' With zero or one hit, SingleOrDefault yields that hit or Nothing.
                LanguageSeries = BestLanguage.SingleOrDefault
            End If

            If LanguageSeries Is Nothing = False Then
                Dim doc2 As XDocument = XDocument.Load(Setting.XmlDb)
                ' Checks the local file for a series item whose SeriesID equals the hit's
                ' seriesid. SingleOrDefault expects at most one such item.
                Dim Series = (From xe In _
              doc2.Elements("Serier") _
             .Elements("TvDb") _
             .Elements("Serier") _
             .Elements("item") _
             Where xe.Elements("SeriesID").Value = LanguageSeries.Elements("seriesid").Value).SingleOrDefault
                ' Only a series not yet stored is fetched and saved. An existing one falls through
                ' and the method returns the empty object.
                If Series Is Nothing Then

                    ' Seeds the object from the search hit first, so these values remain if the
                    ' full record below does not contain the matching Series element.
                    newserier.SeriesID = LanguageSeries.Elements("seriesid").Value
                    newserier.Language = LanguageSeries.Elements("language").Value
                    newserier.SeriesName = LanguageSeries.Elements("SeriesName").Value
                    newserier.banner = LanguageSeries.Elements("banner").Value
                    newserier.Overview = LanguageSeries.Elements("Overview").Value
                    ' FirstAired is a Date, so non-date text such as an empty string is skipped
                    ' and the default Date is kept.
                    If IsDate(LanguageSeries.Elements("FirstAired").Value) Then newserier.FirstAired = LanguageSeries.Elements("FirstAired").Value
                    newserier.IMDB_ID = LanguageSeries.Elements("IMDB_ID").Value
                    newserier.zap2it_id = LanguageSeries.Elements("zap2it_id").Value
                    newserier.id = LanguageSeries.Elements("id").Value

                    ' Second request: the full record for the chosen seriesid in the chosen hit's
                    ' language, built from the mirror, the configured API key and both values. It
                    ' replaces doc.
                    url = TvdbMirror.GetMirrors.MirrorPath & "/api/" & Setting.ApiKey & "/series/" & LanguageSeries.Elements("seriesid").Value & "/all/" & LanguageSeries.Elements("language").Value & ".xml"
                    doc = XDocument.Load(url)

                    'Checken of er series in std taal
                    Dim BackEng = (From xe In _
                         doc.Elements("Data").Elements("Series")
                         Where xe.Elements("id").Value = LanguageSeries.Elements("id").Value _
                        Select xe).SingleOrDefault
                    ' When the full record holds the Series element with the same id, its fields
                    ' overwrite the seeded ones. Episodes are only imported inside this branch.
                    If BackEng Is Nothing = False Then

                        newserier.Actors = BackEng.Elements("Actors").Value
                        newserier.Airs_DayOfWeek = BackEng.Elements("Airs_DayOfWeek").Value
                        newserier.Airs_Time = BackEng.Elements("Airs_Time").Value
                        ' banner is assigned again, so a different path here triggers another
                        ' picture download through the setter.
                        newserier.banner = BackEng.Elements("banner").Value
                        newserier.ContentRating = BackEng.Elements("ContentRating").Value
                        newserier.fanart = BackEng.Elements("fanart").Value
                        If IsDate(BackEng.Elements("FirstAired").Value) Then newserier.FirstAired = BackEng.Elements("FirstAired").Value
                        newserier.Genre = BackEng.Elements("Genre").Value
                        newserier.id = BackEng.Elements("id").Value
                        newserier.IMDB_ID = BackEng.Elements("IMDB_ID").Value
                        newserier.Language = BackEng.Elements("Language").Value
                        newserier.lastupdated = BackEng.Elements("lastupdated").Value
                        newserier.Network = BackEng.Elements("Network").Value
                        newserier.Overview = BackEng.Elements("Overview").Value
                        newserier.Rating = BackEng.Elements("Rating").Value
                        ' Runtime is an Integer, so a non-numeric value is ignored and the
                        ' property stays 0.
                        If IsNumeric(BackEng.Elements("Runtime").Value) Then newserier.Runtime = BackEng.Elements("Runtime").Value
                        newserier.SeriesID = BackEng.Elements("SeriesID").Value
                        newserier.SeriesName = BackEng.Elements("SeriesName").Value
                        newserier.Status = BackEng.Elements("Status").Value
                        newserier.zap2it_id = BackEng.Elements("zap2it_id").Value

                        ' Selects the episodes in the full record that belong to this seriesid.
                        Dim EpisodeSeries = From xe In doc.Elements("Data").Elements("Episode")
                            Where xe.Elements("seriesid").Value = LanguageSeries.Elements("seriesid").Value Select xe

                        ' Reports a fixed 10 percent to the form's background worker before the
                        ' episode loop. No further progress is reported from here.
                        Form1.BWNewSerie.ReportProgress(10)
                        If EpisodeSeries.Count <> 0 Then
                            For Each element In EpisodeSeries
                                ' The file is re-read on every pass, so each duplicate check sees
                                ' the file as it is at that moment rather than a copy taken before
                                ' the loop.
                                doc2 = XDocument.Load(Setting.XmlDb)
                                Series = (From xe In _
                          doc2.Elements("Serier") _
                         .Elements("TvDb") _
                         .Elements("Episodes") _
                         .Elements("item") _
                          Where xe.Elements("id").Value = element.Elements("id").Value).SingleOrDefault
                                ' Episodes whose id is already stored are skipped, so rerunning an
                                ' import does not duplicate them.
                                If Series Is Nothing Then
                                    Dim Episode As New Episode

                                    Episode.absolute_number = element.Elements("absolute_number").Value
                                    Episode.Combined_episodenumber = element.Elements("Combined_episodenumber").Value
                                    Episode.Combined_season = element.Elements("Combined_season").Value
                                    Episode.Director = element.Elements("Director").Value
                                    Episode.DVD_chapter = element.Elements("DVD_chapter").Value
                                    Episode.DVD_discid = element.Elements("DVD_discid").Value
                                    Episode.DVD_episodenumber = element.Elements("DVD_episodenumber").Value
                                    Episode.DVD_season = element.Elements("DVD_season").Value
                                    ' A missing or non-numeric image flag is stored as 0 instead
                                    ' of being converted.
                                    If IsNumeric(element.Elements("EpImgFlag").Value) = True Then
                                        Episode.EpImgFlag = element.Elements("EpImgFlag").Value
                                    Else
                                        Episode.EpImgFlag = 0
                                    End If
                                    Episode.EpisodeName = element.Elements("EpisodeName").Value
                                    Episode.EpisodeNumber = element.Elements("EpisodeNumber").Value
                                    Episode.filename = element.Elements("filename").Value
                                    If IsDate(element.Elements("FirstAired").Value) = True Then
                                        Episode.FirstAired = element.Elements("FirstAired").Value
                                    End If

                                    Episode.GuestStars = element.Elements("GuestStars").Value
                                    Episode.id = element.Elements("id").Value
                                    Episode.IMDB_ID = element.Elements("IMDB_ID").Value
                                    Episode.Language = element.Elements("Language").Value
                                    Episode.lastupdated = element.Elements("lastupdated").Value
                                    Episode.Overview = element.Elements("Overview").Value
                                    Episode.ProductionCode = element.Elements("ProductionCode").Value

                                    ' An empty rating becomes 0.0. Any other text is assigned as
                                    ' is.
                                    If element.Elements("Rating").Value <> "" Then
                                        Episode.Rating = element.Elements("Rating").Value
                                    Else
                                        Episode.Rating = 0.0
                                    End If

                                    Episode.seasonid = element.Elements("seasonid").Value
                                    Episode.SeasonNumber = element.Elements("SeasonNumber").Value
                                    Episode.seriesid = element.Elements("seriesid").Value
                                    Episode.Writer = element.Elements("Writer").Value

                                    ' Each new episode is persisted immediately, before the series
                                    ' item is written.
                                    Episode.CreateNew()
                                End If
                            Next
                        End If
                    End If
                    ' The series item is appended last, after all its episodes.
                    newserier.CreateNew()
                End If
            End If
            ' Returns the filled object when an import happened, otherwise the blank one from the
            ' start of the method.
            Return newserier
        End Function
        ''' <summary>
        ''' Appends the current property values as a new series item and saves the file. It does not
        ''' check for an existing item with the same id or SeriesID.
        ''' </summary>
        Public Sub CreateNew()
            Dim Setting As New Settings
            Dim doc As XDocument = XDocument.Load(Setting.XmlDb)
            ' Indexing with (0) takes the first element at each level and throws if the root, TvDb
            ' or Serier container is missing.
            Dim Series = doc.Elements("Serier")(0).Elements("TvDb")(0).Elements("Serier")(0)

            ' The child element names written here are the same ones read back by GetAll, GetById
            ' and GetByTitel. Renaming one breaks the round trip.
            Series.Add(New XElement("item", _
                                    New XElement("id", id), _
                                     New XElement("SeriesName", SeriesName), _
                                     New XElement("Status", Status), _
                                     New XElement("Genre", Genre), _
                                     New XElement("IMDB_ID", IMDB_ID), _
                                     New XElement("Rating", Rating), _
                                     New XElement("Runtime", Runtime), _
                                     New XElement("Airs_DayOfWeek", Airs_DayOfWeek), _
                                     New XElement("Airs_Time", Airs_Time), _
                                     New XElement("FirstAired", FirstAired), _
                                     New XElement("Language", Language), _
                                     New XElement("Overview", Overview), _
                                     New XElement("banner", banner), _
                                     New XElement("fanart", fanart), _
                                    New XElement("lastupdated", lastupdated), _
                                    New XElement("Actors", Actors), _
                                    New XElement("ContentRating", ContentRating), _
                                    New XElement("Network", Network), _
                                    New XElement("SeriesID", SeriesID), _
                                    New XElement("zap2it_id", zap2it_id)))
            ' Saves over the same file that was loaded, keeping all other content.
            doc.Save(Setting.XmlDb)
        End Sub
        ''' <summary>
        ''' Removes the series whose id child equals SerieId, together with every episode whose
        ''' seriesid child equals the same number, then saves. A number that matches nothing still
        ''' rewrites the file unchanged.
        ''' </summary>
        Public Sub Delete(ByVal SerieId As Integer)
            Dim Setting As New Settings
            Dim doc As XDocument = XDocument.Load(Setting.XmlDb)
            ' Series items are matched on id, not on SeriesID.
            doc.Elements("Serier").Elements("TvDb").Elements("Serier").Elements("item").Where(Function(xe) xe.Elements("id").Value = SerieId).Remove()
            ' Episodes are matched on their seriesid child, so SerieId must match that value for
            ' episodes to go.
            doc.Elements("Serier").Elements("TvDb").Elements("Episodes").Elements("item").Where(Function(xe) xe.Elements("seriesid").Value = SerieId).Remove()
            doc.Save(Setting.XmlDb)
        End Sub
        ''' <summary>
        ''' Fields mirror the child elements of a series item. The typed ones convert from XML text
        ''' on assignment.
        ''' </summary>
        Public Property id As Integer
        Public Property Actors As String
        Public Property Airs_DayOfWeek As String
        Public Property Airs_Time As String
        Public Property ContentRating As String
        ''' <summary>
        ''' A Date rather than text, so every writer guards assignments with IsDate where the source
        ''' may be empty.
        ''' </summary>
        Public Property FirstAired As Date
        Public Property Genre As String
        Public Property IMDB_ID As String
        Public Property Language As String
        Public Property Network As String
        Public Property Overview As String
        ''' <summary>
        ''' Kept as text, so an empty rating needs no guard.
        ''' </summary>
        Public Property Rating As String
        ''' <summary>
        ''' An Integer, so an empty or non-numeric source value cannot be assigned directly.
        ''' </summary>
        Public Property Runtime As Integer
        Public Property SeriesID As Integer
        Public Property SeriesName As String
        Public Property Status As String
        ''' <summary>
        ''' The value is a relative image path. A non-empty value is first fetched to that path if
        ''' missing, then stored.
        ''' </summary>
        Public Property banner As String
            Set(ByVal value As String)
                ' Empty values skip the download but still overwrite the stored path.
                If value <> "" Then
                    GetPicture(value)
                End If
                _banner = value
            End Set
            Get
                Return _banner
            End Get
        End Property
        ''' <summary>
        ''' Same download-then-store behaviour as banner.
        ''' </summary>
        Public Property fanart As String
            Set(ByVal value As String)
                If value <> "" Then
                    GetPicture(value)
                End If
                _fanart = value
            End Set
            Get
                Return _fanart
            End Get
        End Property
        Public Property lastupdated As String
        Public Property zap2it_id As String
        ''' <summary>
        ''' Downloads the image at a fixed remote banners base plus the relative path. It saves it
        ''' under the same relative path, resolved against the process's current directory.
        ''' </summary>
        Private Sub GetPicture(ByVal Value As String)
            ' An existing local file is never re-downloaded or refreshed.
            If File.Exists(Value) = False Then
                Dim imageUrl As String = "http://thetvdb.com/banners/" & Value
                Dim request As WebRequest = WebRequest.Create(imageUrl)
                Using r As WebResponse = request.GetResponse()
                    ' The response stream is decoded as an image. A non-image or failed request
                    ' throws out of the property setter.
                    Dim x As Image = Image.FromStream(r.GetResponseStream())

                    Dim filename As String = Path.GetFileName(Value)
                    ' For example, "graphical/123.jpg" gives filename "123.jpg", and the folder
                    ' "graphical/" is created if absent. A bare "123.jpg" equals its filename, so
                    ' no folder is created.
                    If Value <> filename AndAlso Directory.Exists(Value.Replace(filename, "")) = False Then
                        Directory.CreateDirectory(Value.Replace(filename, ""))
                    End If
                    ' Written to the same relative path that File.Exists checked, so the next
                    ' assignment of this value skips the download.
                    x.Save(Value)
                    x.Dispose()
                End Using
            End If
        End Sub

    End Class
End Namespace
