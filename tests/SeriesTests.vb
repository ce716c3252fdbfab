' Jobs that reach TheTVDB, its pictures, the torrent feeds and VLC: the stand-ins in stubs/.
Public Class SeriesTests
    Inherits ProgramTest

    Private Shared Function Torrentz() As IEnumerable(Of XElement)
        ' The file is loaded from the working folder on every call, so each assertion sees what
        ' the program saved last.
        Return XDocument.Load("db.xml").Root.<Torrentz>.<item>
    End Function

    Private Shared Function Item(ByVal Sesong As Integer, ByVal Episod As Integer) As XElement
        ' Single throws when no record or more than one record has this season and episode, so a
        ' duplicated torrent record also fails the calling test.
        Return Torrentz().Single(Function(T) T.@Sesong = Sesong And T.@Episod = Episod)
    End Function

    ' The Watchers added and searched once, then selected in the list, as the user clicks it.
    Private Function Watchers() As Form1
        Dim F As Form1 = Open()
        AddSerie(F, "The Watchers")
        ' One background pass fills the hit counts before the series is selected, which the tests
        ' built on this need for the found-episode nodes.
        Search(F)
        F.LVSerier.Items(0).Selected = True
        Return F
    End Function

    <Fact>
    Public Sub WatchANewSeries()
        Dim F As Form1 = Open()
        Click(F.BTNAdd)
        ' With an empty title the click starts no fetch.
        Assert.False(F.BWNewSerie.IsBusy)
        AddSerie(F, "Nowhere Man")
        ' A title the stub's search does not match leaves the list empty.
        Assert.Empty(F.LVSerier.Items)
        ' Enter pressed twice, then the next title typed while the first is fetched.
        F.TbNewSerie.Text = "The Watchers"
        ' The second click comes while the first fetch runs, and "Lost" is typed before it ends.
        ' The wait below needs the worker idle and the box cleared, and the assertions check that
        ' The Watchers was stored under id 80001.
        Click(F.BTNAdd)
        Click(F.BTNAdd)
        F.TbNewSerie.Text = "Lost"
        Pump(Function() Not F.BWNewSerie.IsBusy AndAlso F.TbNewSerie.Text = "" AndAlso F.TabControl1.Enabled)
        Assert.Equal("The Watchers", New Serier().GetById("80001").Titel)
        Assert.Contains("Hämtar info om: The Watchers", F.TBLogg.Text)
        Assert.Equal(100, F.ProgressBar1.Value)
        Assert.Equal("The Watchers", F.LVSerier.Items(0).Text)
        Assert.Equal(4, XDocument.Load("tvdb.xml").Root.<TvDb>.<Episodes>.<item>.Count)
        Assert.Equal(4, Torrentz.Count)
        ' These paths are the ones the stub gives in the banner, fanart and filename fields, and
        ' the stub answers every banners request with a grey PNG, so the program saves pictures
        ' under the relative paths it was sent.
        Assert.True(File.Exists("graphical/80001-g.jpg"))
        Assert.True(File.Exists("fanart/original/80001-1.jpg"))
        Assert.True(File.Exists("episodes/80001/2004.jpg"))
        AddSerie(F, "The Watchers")
        ' Adding the same title again keeps four episodes and four torrent records, so nothing is
        ' duplicated.
        Assert.Equal(4, XDocument.Load("tvdb.xml").Root.<TvDb>.<Episodes>.<item>.Count)
        Assert.Equal(4, Torrentz.Count)
        ' A title with a query character, and no first-aired date or runtime.
        AddSerie(F, "Cats + Dogs")
        Assert.Equal({"Cats + Dogs", "S0", "E0", "Slut"}, Row(F, "Cats + Dogs"))
    End Sub

    <Fact>
    Public Sub TheSpecialOfSeasonZeroGetsNoTorrentRecord()
        AddSerie(Open(), "Lost")
        ' Lost has three episodes but only two torrent records, both of season 4, so the season 0
        ' special is left out.
        Assert.Equal(3, XDocument.Load("tvdb.xml").Root.<TvDb>.<Episodes>.<item>.Count)
        Assert.Equal({"4", "4"}, Torrentz.Select(Function(T) T.@Sesong))
    End Sub

    <Fact>
    Public Sub TheListShowsTheLastFoundEpisodeAndTheNextDateOrSlut()
        ' The seeded E10 has no hits and a first-aired date of 1/10/2008, and the row expected for
        ' Ten Nights shows 1/11/2008, one day later.
        Seed(80009, "Ten Nights", "Continuing", {1, 9, 1}, {1, 10, 0})
        Dim F As Form1 = Open()
        AddSerie(F, "The Watchers")
        AddSerie(F, "Lost")
        Search(F)
        ' The Watchers shows its last found episode and the 2099 date, while Lost shows "Slut" in
        ' the date column.
        Assert.Equal({"The Watchers", "S1", "E2", CStr(#1/16/2099#)}, Row(F, "The Watchers"))
        Assert.Equal({"Lost", "S4", "E13", "Slut"}, Row(F, "Lost"))
        Assert.Equal({"Ten Nights", "S1", "E9", CStr(#1/11/2008#)}, Row(F, "Ten Nights"))
    End Sub

    <Fact>
    Public Sub SelectingASeriesShowsBannerActorsAndFoundEpisodesBySeason()
        Dim F As Form1 = Watchers()
        ' The banner location is the relative path the stub derives from the series id, 80001
        ' here.
        Assert.Equal("graphical/80001-g.jpg", F.PBSerieBanner.ImageLocation)
        Assert.Equal({"Anna Berg", "Erik Lind"}, F.LBSkadespelare.Items.Cast(Of String))
        Assert.Equal({"S01", "S02"}, F.TVSesonger.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        Assert.Equal({"E01 V", "E02 V"}, F.TVSesonger.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        ' S02 gets a node but no episode nodes beneath it, because its episode had no hits in the
        ' search.
        Assert.Empty(F.TVSesonger.Nodes(1).Nodes)
    End Sub

    <Fact>
    Public Sub SelectingAnEpisodeShowsItsPictureOverviewAndTorrents()
        Dim F As Form1 = Watchers()
        Node(F, "S01", "E01 V")
        ' The picture path is the stub's filename for episode id 2001, which is 80001's S1E1.
        Assert.Equal("episodes/80001/2001.jpg", F.PBEpisod.ImageLocation)
        Assert.Equal("The first night.", F.TBSpoiler.Text)
        Assert.Equal("The Watchers S01E01 - ", F.GBEpisod.Text)
        ' The expected lines come from the two torrent titles of S01E01 shown in the next test, so
        ' "Kvalite 2" matches their count.
        Assert.Equal({"Kvalite 2", "", "720p", "HDTV", "X264", "", "HDTV", "", ""}, Split(F.LabelInfo.Text, vbNewLine))
        Assert.True(F.BTNLaddaNed.Enabled)
    End Sub

    <Fact>
    Public Sub TheBackgroundSearchStoresHitsAndDatesTheRest()
        Dim F As Form1 = Watchers()
        Assert.Contains("Uppdaterar: The Watchers S1E1", F.TBLogg.Text)
        ' The URL is the tv feed's, with the season and episode written as "S01 E01".
        Assert.Equal("2", Item(1, 1).<Antal>.Value)
        Assert.Equal("http://www.torrentz.com/tv?q=The Watchers S01 E01", Item(1, 1).<Url>.Value)
        Assert.Equal({"The.Watchers.S01E01.720p.HDTV.x264", "The.Watchers.S01E01.HDTV.XviD"}, Item(1, 1).<Torrent>.<Titel>.Select(Function(T) T.Value))
        ' S1E3's Uppdaterad holds the 2099 date that the list shows, not the time of the search.
        Assert.Equal(#1/16/2099#, CDate(Item(1, 3).<Uppdaterad>.Value))
        Assert.Equal("0", Item(2, 1).<Antal>.Value)
        ' An episode without hits is still stamped with the time of the search.
        Assert.InRange(CDate(Item(2, 1).<Uppdaterad>.Value), Date.Now.AddMinutes(-1), Date.Now)
        ' An item of an older file, without Sesong and Episod, is season 0 in the tree, and is read
        ' and stored as S0E0.
        Dim Db As XDocument = XDocument.Load("db.xml")
        ' This record has no Sesong or Episod attributes. EpisodId 2009 is used so that it cannot
        ' clash with the records the program wrote.
        Db.Root.<Torrentz>(0).Add(<item SerieId="80001"><EpisodId>2009</EpisodId><Antal>0</Antal><Uppdaterad></Uppdaterad></item>)
        Db.Save("db.xml")
        F.LVSerier.Items(0).Selected = False
        ' Deselecting and reselecting makes the window rebuild the tree from the edited db.xml.
        F.LVSerier.Items(0).Selected = True
        Assert.Equal({"S01", "S02", "S00"}, F.TVSesonger.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        Search(F)
        ' Item(0, 0) finding exactly one record shows the old item was rewritten with Sesong 0 and
        ' Episod 0 once the search stamped it.
        Assert.InRange(CDate(Item(0, 0).<Uppdaterad>.Value), Date.Now.AddMinutes(-1), Date.Now)
    End Sub

    <Fact>
    Public Sub AnEpisodeFoundOnlyOnTheGeneralFeedIsNotVerified()
        Dim F As Form1 = Open()
        AddSerie(F, "Lost Worlds")
        Search(F)
        ' Only the general feed, which ignores the feed attribute, matched this title. The URL
        ' therefore uses search?q=, and the episode node lacks the " V" that verified episodes
        ' carry.
        Assert.Equal("1", Item(1, 1).<Antal>.Value)
        Assert.Equal("http://www.torrentz.com/search?q=Lost Worlds S01 E01", Item(1, 1).<Url>.Value)
        Assert.Single(Item(1, 1).<Torrent>)
        F.LVSerier.Items(0).Selected = True
        Assert.Equal({"E01"}, Node(F, "S01").Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
    End Sub

    <Fact>
    Public Sub TheBackgroundSearchMovesAFoundMovie()
        Dim F As Form1 = Open()
        For Each Titel In {"Inception", "Nowhere"}
            F.TBNewMovie.Text = Titel
            ' Each click adds the typed title to the watched movies.
            Click(F.BtnNewMovie)
        Next
        Search(F)
        ' Inception, with hits on the movies feed, moves to the found list, while Nowhere stays
        ' and gets a fresh Uppdaterad.
        Assert.Equal({"Inception"}, F.LBFindedMovies.Items.Cast(Of String))
        Assert.Equal({"Nowhere"}, F.LBMovies.Items.Cast(Of String))
        Dim Found As Movie = New Movie().GetByTitle("Inception")
        Assert.Equal("http://www.torrentz.com/movies?q=Inception", Found.Url)
        Assert.Equal(2, Found.Antal)
        Assert.InRange(New Movie().GetByTitle("Nowhere").Uppdaterad, Date.Now.AddMinutes(-1), Date.Now)
    End Sub

    <Fact>
    Public Sub ADeletedSeriesLeavesTheListAndCanBeAddedAgain()
        Dim F As Form1 = Open()
        AddSerie(F, "The Watchers")
        F.LVSerier.Items(0).Selected = True
        Click(F.BtnDeleteSerie)
        Assert.Empty(F.LVSerier.Items)
        ' Deleting the series also removes its torrent records and its episodes from the two
        ' files.
        Assert.Empty(Torrentz)
        Assert.Empty(XDocument.Load("tvdb.xml").Root.<TvDb>.<Episodes>.<item>)
        AddSerie(F, "The Watchers")
        Assert.Equal("The Watchers", F.LVSerier.Items(0).Text)
        ' After the delete, adding again fetches everything anew, giving the same four torrent
        ' records.
        Assert.Equal(4, Torrentz.Count)
    End Sub

    <Fact>
    Public Sub PlayStartsVlcWithTheEpisodesFile()
        Dim Media As String = MyFolder("media", "Lost.S04E13.720p.x264.mkv")
        Dim F As Form1 = Open()
        AddSerie(F, "Lost")
        Search(F)
        F.LVSerier.Items(0).Selected = True
        Node(F, "S04", "E13 V")
        Click(F.BtnWatch)
        ' The wait is needed because the player runs apart from the test. The log should hold the
        ' full path of the file found under Min Mapp.
        Pump(Function() File.Exists("vlc.log"))
        Assert.Equal(Path.Combine(Media, "Lost", "Lost.S04E13.720p.x264.mkv"), File.ReadAllText("vlc.log").Trim())
    End Sub
End Class
