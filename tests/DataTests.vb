' The data classes' public calls that the window does not make.
Public Class DataTests
    Inherits ProgramTest

    <Fact>
    Public Sub GetNewEpisodeStoresAnEpisodeOnceWithItsTorrentRecord()
        ' Each assertion below depends on the one before it, because the episode, its torrent
        ' record and the series lookups all share the db.xml and tvdb.xml of this test's working
        ' folder.
        Dim Episode As New TvDb.Episode
        ' The first call fetches episode S1E3 of series 80001 through the stub and stores it.
        ' GetById then reads back its name, and GetEpisod finds a torrent record that points at
        ' the same id 2004.
        Assert.Equal(2004, Episode.GetNewEpisode(80001, 1, 3).id)
        Assert.Equal("Tomorrow", Episode.GetById(2004).EpisodeName)
        Assert.Equal(2004, New Torrents().GetEpisod(80001, 1, 3).EpisodId)
        ' Once the episode is stored, a second call returns an episode with id 0 instead of 2004,
        ' and a series the catalogue lacks gives Nothing.
        Assert.Equal(0, Episode.GetNewEpisode(80001, 1, 3).id)
        Assert.Null(Episode.GetNewEpisode(99999, 1, 1))
        ' An episode without a first-aired date.
        Assert.Equal(4001, Episode.GetNewEpisode(80003, 1, 1).id)
    End Sub

    <Fact>
    Public Sub GetLanguagesFindsSvenska()
        Dim Language As TvDb.languages = New TvDb.languages().GetLanguages()
        Assert.Equal({"Svenska", "sv"}, {Language.Name, Language.Abbreviation})
        Assert.Equal(28, Language.Id)
    End Sub

    <Fact>
    Public Sub TheMirrorsFlagsComeFromItsTypemask()
        Dim Mirror As TvDb.Mirror = New TvDb.Mirror().GetMirrors()
        Assert.Equal("http://www.thetvdb.com", Mirror.MirrorPath)
        ' The stub's mirror has typemask 7, and the Boolean And needs all three flags to be True.
        Assert.True(Mirror.HasXml And Mirror.HasBanner And Mirror.HasZip)
        ' With typemask 2 only HasBanner stays True, so each flag follows its own bit of the mask
        ' rather than the whole value being nonzero.
        Mirror.Typemask = 2
        Assert.Equal({False, True, False}, {Mirror.HasXml, Mirror.HasBanner, Mirror.HasZip})
    End Sub

    <Fact>
    Public Sub TheExactTitleIsFetchedAndFoundByIdOrTitle()
        Assert.Equal(73739, New TvDb.Serier().GetNewSerie("Lost").id)
        Dim Serie As New TvDb.Serier
        Assert.Equal("Lost", Serie.GetById(73739).SeriesName)
        ' Looking up "LOST" finds the record stored as "Lost", so the title lookup ignores case. A
        ' title never stored gives an object whose SeriesName is Nothing, not Nothing itself.
        Assert.Equal(73739, Serie.GetByTitel("LOST").id)
        Assert.Null(Serie.GetByTitel("Lost Worlds").SeriesName)
    End Sub

    <Fact>
    Public Sub FinnsSerieMatchesTheExactTitleThatUpdateRenames()
        Dim Serie As New Serier With {.SerieId = 73739, .Titel = "Lost"}
        Serie.CreateNew()
        Assert.True(Serie.FinnsSerie("Lost"))
        ' FinnsSerie compares case-sensitively, unlike GetByTitel above.
        Assert.False(Serie.FinnsSerie("lost"))
        Serie.Titel = "Lost (2004)"
        ' Update is given the old title "Lost", and afterwards only the new Titel is found, so the
        ' stored record is renamed in place under the same SerieId.
        Serie.Update("Lost")
        Assert.False(Serie.FinnsSerie("Lost"))
        Assert.Equal("Lost (2004)", Serie.GetById("73739").Titel)
    End Sub

    <Fact>
    Public Sub GetAllFilesListsMyFolderWithSubfolders()
        MyFolder("media", "Lost.S04E13.HDTV.avi")
        ' MyFolder puts the episode file in a Lost subfolder and Other.S01E01.avi at the top, so
        ' both names appear only if subfolders are searched. They are sorted because the listing
        ' order is not checked.
        Assert.Equal({"Lost.S04E13.HDTV.avi", "Other.S01E01.avi"}, New MySeriesFiles().GetAllFiles().Select(Function(M) M.Filename).OrderBy(Function(N) N))
    End Sub

    <Fact>
    Public Sub PrintAppendsToTheLog()
        Dim F As Form1 = Open()
        F.TBLogg.Text = "first" & vbNewLine
        ' Print reaches the log through Form1's default instance, the same one Open showed, and
        ' adds the line after the existing text.
        Call New Functions().Print("second")
        Assert.Equal("first" & vbNewLine & "second" & vbNewLine, F.TBLogg.Text)
    End Sub
End Class
