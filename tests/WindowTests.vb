' Jobs of the window that need no network: start, movies, seasons and episodes, tray, log.
Public Class WindowTests
    Inherits ProgramTest

    <Fact>
    Public Sub StartCreatesTheFilesLoadsTheListsAndStartsTheTimers()
        Dim M As New Movie With {.Titel = "Heat"}
        M.CreateNew()
        ' The default instance is shown directly rather than through Open, because Open stops
        ' TimerUppdate, whose state is checked here.
        Dim F As Form1 = Global.TorrentWatcher.My.MyProject.Forms.Form1
        F.Show()
        ' The files are created in the fresh temporary folder, so they come from this start and
        ' not from an earlier test.
        Assert.True(File.Exists("db.xml"))
        Assert.True(File.Exists("tvdb.xml"))
        Assert.Equal({"Heat"}, F.LBMovies.Items.Cast(Of String))
        Assert.True(F.Timer1.Enabled)
        Assert.True(F.TimerUppdate.Enabled)
        Assert.Equal(3000, F.TimerUppdate.Interval)
    End Sub

    <Fact>
    Public Sub WatchAMovieButNotAnEmptyTitle()
        Dim F As Form1 = Open()
        ' With the box empty the click adds nothing, which is why exactly one movie is stored
        ' afterwards.
        Click(F.BtnNewMovie)
        F.TBNewMovie.Text = "Inception"
        Click(F.BtnNewMovie)
        Assert.Equal({"Inception"}, F.LBMovies.Items.Cast(Of String))
        Assert.Equal("", F.TBNewMovie.Text)
        Assert.Single(New Movie().GetAll)
    End Sub

    <Fact>
    Public Sub DeleteAFoundMovie()
        ' An Antal above zero puts the movie in the found list, from which it is selected and
        ' deleted.
        Dim M As New Movie With {.Titel = "Heat", .Antal = 2}
        M.CreateNew()
        Dim F As Form1 = Open()
        F.LBFindedMovies.SelectedIndex = 0
        Click(F.BtnDeleteMovie)
        Assert.Empty(F.LBFindedMovies.Items)
        ' The delete removes the stored movie as well as the list entry.
        Assert.Empty(New Movie().GetAll)
    End Sub

    ' Two found episodes in S01 and one in S02, shown in the tree once Timer1 selects the series.
    Private Function TwoSeasons() As Form1
        Seed(80001, "The Watchers", "Continuing", {1, 1, 2}, {1, 2, 1}, {2, 1, 1})
        Dim F As Form1 = Open()
        ' The tree fills only once Timer1 has selected the series, so Node is safe to use after
        ' this wait.
        Pump(Function() F.TVSesonger.Nodes.Count = 2)
        Return F
    End Function

    <Fact>
    Public Sub DeleteAnEpisodeThenASeasonRebuildsTheTree()
        Dim F As Form1 = TwoSeasons()
        Node(F, "S01", "E01 V")
        ' Deleting E01 leaves E02 as the only episode under S01.
        Click(F.BtnDeleteEpisod)
        Assert.Equal({"E02 V"}, Node(F, "S01").Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        F.LVSerier.Items(0).Selected = True
        Node(F, "S02")
        Click(F.BtnDeleteSesong)
        Assert.Equal({"S01"}, F.TVSesonger.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        ' Of the three seeded records, one went with E01 and one with season 2, which leaves only
        ' S1E2.
        Assert.Equal(1, New Torrents().GetBySerieId(80001).Count)
    End Sub

    <Fact>
    Public Sub MarkASeasonThenOneEpisodeDownloaded()
        Dim F As Form1 = TwoSeasons()
        ' No node selected yet: nothing to mark.
        F.CbLaddatNed.Checked = True
        F.CbLaddatNed.Checked = False
        Node(F, "S01")
        ' Checking with S01 selected marks both of its episodes, and unchecking with E01 selected
        ' unmarks only E01. S2E1 is never touched.
        F.CbLaddatNed.Checked = True
        Node(F, "S01", "E01 V")
        F.CbLaddatNed.Checked = False
        Dim T As New Torrents
        Assert.False(T.IsEpisodDownloaded(80001, 1, 1))
        Assert.True(T.IsEpisodDownloaded(80001, 1, 2))
        Assert.False(T.IsEpisodDownloaded(80001, 2, 1))
    End Sub

    <Fact>
    Public Sub MinimizeShowsTheTrayIconAndItsMenuRestoresTheWindow()
        Dim F As Form1 = Open()
        Assert.False(F.NotifyIcon1.Visible)
        F.WindowState = FormWindowState.Minimized
        ' The tray icon appears on a later event rather than at once, hence the wait.
        Pump(Function() F.NotifyIcon1.Visible)
        Assert.False(F.ShowInTaskbar)
        Assert.Same(F.CMSTray, F.NotifyIcon1.ContextMenuStrip)
        ' The menu item restores the window, puts it back in the taskbar and hides the icon again.
        F.VisaFönsterToolStripMenuItem.PerformClick()
        Assert.Equal(FormWindowState.Normal, F.WindowState)
        Assert.True(F.ShowInTaskbar)
        Assert.False(F.NotifyIcon1.Visible)
    End Sub

    <Fact>
    Public Sub ASeriesWithEveryEpisodeFoundGetsNoDate()
        Seed(80001, "The Watchers", "Continuing", {1, 1, 2}, {1, 2, 1})
        Dim F As Form1 = Open()
        Assert.True(F.Timer1.Enabled)
        ' The row has only three cells because no unfound episode remains to give a next date.
        Assert.Equal({"The Watchers", "S1", "E2"}, Row(F, "The Watchers"))
    End Sub

    <Fact>
    Public Sub MyFolderIsKeptAndSokFindsLostS04E13()
        Dim Media As String = MyFolder("media", "Lost.S04E13.720p.HDTV.x264.mkv")
        Assert.Equal(Media, New Settings().MyFolder)
        Dim F As Form1 = Open()
        ' The folder saved through Settings is loaded into the text box when the form starts.
        Assert.Equal(Media, F.TBSeriesFolder.Text)
        Click(F.BtnSeriesSearchMyFolder)
        Assert.Contains("Lost.S04E13.720p.HDTV.x264.mkv", F.TBLogg.Text)
        ' A release name ending in one of the letters of "sample" is found; a sample file is not.
        MyFolder("group", "Lost.S04E13.HDTV.XviD-LOL.avi")
        ' The sample file sits next to the release whose name ends in "LOL", and the newest log
        ' line must name the release, not the sample.
        File.WriteAllText(Path.Combine(Folder, "group", "Lost", "Lost.S04E13.HDTV.XviD-LOL.sample.avi"), "")
        Click(F.BtnSeriesSearchMyFolder)
        Assert.EndsWith(" Lost.S04E13.HDTV.XviD-LOL.avi", F.TBLogg.Lines(0))
        ' Without the file, Sök logs nothing.
        File.Delete(Path.Combine(Folder, "group", "Lost", "Lost.S04E13.HDTV.XviD-LOL.avi"))
        Dim Logged As String = F.TBLogg.Text
        Click(F.BtnSeriesSearchMyFolder)
        ' The log text must stay exactly as it was.
        Assert.Equal(Logged, F.TBLogg.Text)
    End Sub

    <Fact>
    Public Sub TheLogPutsTheNewestLineFirstAndTheFilmerTabMirrorsIt()
        Dim F As Form1 = Open()
        ' Each search uses the folder typed into the box, and MyFolder also saves it in Settings.
        F.TBSeriesFolder.Text = MyFolder("old", "Lost.S04E13.HDTV.avi")
        Click(F.BtnSeriesSearchMyFolder)
        F.TBSeriesFolder.Text = MyFolder("new", "Lost.S04E13.720p.x264.mkv")
        Click(F.BtnSeriesSearchMyFolder)
        Dim Lines() As String = F.TBLogg.Lines
        Assert.EndsWith("Lost.S04E13.720p.x264.mkv", Lines(0))
        ' The later search is logged on the first line, above the earlier one.
        Assert.EndsWith("Lost.S04E13.HDTV.avi", Lines(1))
        ' The wait allows the Filmer tab's log to be copied on a later event rather than at once.
        Pump(Function() F.TbLoggMovies.Text = F.TBLogg.Text)
    End Sub
End Class
