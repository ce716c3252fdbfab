' Main window of a watcher that tracks series and movies, shows their seasons, episodes, torrents
' and episode details, and opens downloads or plays local files. A 3-second timer starts
' BackgroundWorker1, which refreshes stale episode torrents and watched movies and then reloads
' both lists; BWNewSerie adds a new series in the background. While either worker writes, it sets
' the shared isDbAccessible flag to False, and a 50 ms timer reads that flag to lock the main
' controls. Selecting a series in LVSerier sets SelectedSerie, which the season tree, the episode
' detail view and the delete and download buttons all read. Worker threads write to the log only
' through SetText, which moves the call onto the UI thread.
Imports System.Threading
Imports TorrentWatcher.TvDb
Imports System.Xml.Linq
Imports TorrentWatcher.Functions
Public Class Form1
    ''' <summary>
    ''' Supplies the series folder (MyFolder) and the path of the XML file that the season tree
    ''' reads (XmlDb).
    ''' </summary>
    Dim Settings As New Settings
    ''' <summary>
    ''' Signature SetText uses to call itself again on the UI thread through Invoke.
    ''' </summary>
    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Filling both lists before the timers start means Timer1's first tick can already
        ' auto-select the first series.
        NotifyIcon1.Visible = False
        SetLBSerier()
        SetLbMovies()
        ' The flag is held False while the folder setting is read, so Timer1 keeps the main
        ' controls locked during that read.
        isDbAccessible = False
        TBSeriesFolder.Text = Settings.MyFolder
        isDbAccessible = True
        Timer1.Interval = 50
        Timer1.Start()

        TimerUppdate.Interval = 3000
        
        TimerUppdate.Start()

        ' Episode buttons stay off until a node in TVSesonger is selected; TVSesonger_AfterSelect
        ' turns them on.
        BtnWatch.Enabled = False
        BTNLaddaNed.Enabled = False
        BtnDeleteSesong.Enabled = False
        BtnDeleteEpisod.Enabled = False

    End Sub

#Region "Threads"
    ''' <summary>
    ''' Runs on a worker thread, so it reaches the UI only through SetText. The Result it sets tells
    ''' BackgroundWorker1_RunWorkerCompleted whether the lists must be reloaded.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim UppdateLast As Boolean = False


        ' Starta upp serier
        For Each torrent In New Torrents().GetAllUpdates
            ' Only torrents more than 2 hours old are refreshed. For example, one updated at 10:00
            ' and checked at 13:30 gives 3, so it is refreshed; at 11:30 it gives 1 and is
            ' skipped.
            If DateDiff(DateInterval.Hour, torrent.Uppdaterad, Date.Now) > 2 Then

                Dim serie As String = New Serier().GetById(torrent.SerieId).Titel
                ' A torrent whose series has an empty Titel is skipped, and no database write is
                ' flagged for it.
                If serie <> "" Then
                    SetText("Uppdaterar: " & serie & " S" & torrent.Sesong & "E" & torrent.Episod)
                    ' While the flag is False, Timer1_Tick disables the series list, the tree,
                    ' BTNAdd and the tab control, so the user cannot act on data that is being
                    ' rewritten.
                    isDbAccessible = False
                    torrent.GetEpisod(torrent)


                    isDbAccessible = True
                    UppdateLast = True

                End If
            End If
            
        Next

        ' Starta upp filmer
        Dim Movie As New Movie
        For Each Film As Movie In Movie.GetBevakade
            ' Movies use a longer limit than episodes: they are refreshed only when more than 6
            ' hours old.
            If DateDiff(DateInterval.Hour, Film.Uppdaterad, Date.Now) > 6 Then

                SetText("Uppdaterar: " & Film.Titel)

                isDbAccessible = False
                Movie.UpdateMovie(Film)
                isDbAccessible = True
                UppdateLast = True

            End If

        Next


        ' UppdateLast is True if at least one torrent or movie was refreshed during this run.
        If UppdateLast = True Then
            e.Result = "Uppdated"
        Else
            e.Result = ""
        End If

    End Sub

    ''' <summary>
    ''' Polled every 50 ms, so the UI reflects worker state and selection within a tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        If BackgroundWorker1.IsBusy = True Then
            BtnDeleteSesong.Enabled = False
            BtnDeleteEpisod.Enabled = False
        Else

        End If

        ' The movie tab shows a copy of the series log, refreshed on every tick.
        TbLoggMovies.Text = TBLogg.Text


        ' When nothing is selected, the first series is selected automatically. That raises
        ' LVSerier_SelectedIndexChanged, which sets SelectedSerie and fills the tree.
        If SelectedSerie Is Nothing Then
            If Not LVSerier.Items.Count = 0 Then
                LVSerier.Items(0).Selected = True

            End If
        End If

        ' SelectedMovie is non-empty only when something is selected in LBFindedMovies.
        If Not SelectedMovie = "" Then
            BtnMovieDownload.Enabled = True
        Else
            BtnMovieDownload.Enabled = False
        End If


        If isDbAccessible = False Then
            TVSesonger.Enabled = False
            LVSerier.Enabled = False
            BTNAdd.Enabled = False
            TabControl1.Enabled = False

        Else
            TVSesonger.Enabled = True
            LVSerier.Enabled = True
            BTNAdd.Enabled = True
            TabControl1.Enabled = True


        End If

    End Sub

    ''' <summary>
    ''' Starts a refresh only when neither worker is running, so the periodic update and a series
    ''' addition never write at the same time.
    ''' </summary>
    Private Sub TimerUppdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUppdate.Tick

        If BackgroundWorker1.IsBusy = False Then
            If BWNewSerie.IsBusy = False Then
                BackgroundWorker1.RunWorkerAsync()

            End If
        End If


    End Sub
#End Region

#Region "Events"
#Region "Form"

    Private Sub VisaFönsterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisaFönsterToolStripMenuItem.Click
        Me.ShowInTaskbar = True
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False

    End Sub

    ''' <summary>
    ''' Minimizing moves the window from the taskbar to the tray icon; the tray icon and its menu
    ''' item reverse this.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        Select Case Me.WindowState
            Case FormWindowState.Minimized
                ' Hide the Taskbar Icon 
                Me.ShowInTaskbar = False

                ' Show the System Tray Icon 
                NotifyIcon1.Visible = True
        End Select
    End Sub

    Private Sub NotifyIcon1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click

        ' Show the Form under normal state 
        Me.ShowInTaskbar = True
        Me.Show()
        Me.WindowState = FormWindowState.Normal

        ' Hide the Systray Icon 
        NotifyIcon1.Visible = False

    End Sub
#End Region

    ''' <summary>
    ''' Switching tabs reloads both the series list and the movie lists from the database.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

        SetLBSerier()

        SetLbMovies()


    End Sub

    Private Sub BTNAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNAdd.Click
        ' As in TimerUppdate_Tick, a busy worker is not started again, and the new series is not
        ' added while the periodic update writes the database.
        If Not TbNewSerie.Text = "" And Not BWNewSerie.IsBusy And Not BackgroundWorker1.IsBusy Then
            BWNewSerie.RunWorkerAsync(TbNewSerie.Text)

        End If
    

    End Sub

    Private Sub BtnBladdra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSeriesBladdra.Click
        ' Cancelling the dialog leaves both the text box and the setting unchanged.
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        TBSeriesFolder.Text = FolderBrowserDialog1.SelectedPath
        Settings.MyFolder = TBSeriesFolder.Text


    End Sub

    Private Sub BtnSearchMyFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSeriesSearchMyFolder.Click
        If Not TBSeriesFolder.Text = "" Then
            If IO.Directory.Exists(TBSeriesFolder.Text) Then
                Dim Mf As MySeriesFiles = New MySeriesFiles().GetFile("lost", 4, 13)
                If Not Mf Is Nothing Then SetText(Mf.Filename)
                

            End If


        End If

    End Sub

    Private Sub LBSerier_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Lists the distinct Sesong values found for the series in the XML file and adds one node per
    ''' value, with its episodes as children. An id of 0 (Nothing for Integer) clears the tree and
    ''' disables the series buttons instead. The episodes are fetched for SelectedSerie, not for
    ''' SerieId, so SelectedSerie must already be set.
    ''' </summary>
    Public Sub UppdateraTvSesonger(ByVal SerieId As Integer)
        If Not SerieId = Nothing Then
            TVSesonger.Nodes.Clear()
            Dim root As XDocument = XDocument.Load(Settings.XmlDb)

            Dim Sesonger = From T In root.Elements("Serier").Elements("Torrentz").Elements("item") _
                    Where T.@SerieId = SerieId _
                    Select Sesong = T.@Sesong Distinct




            For Each sesong As String In Sesonger
                ' A missing or non-numeric Sesong of an older file is season 0, as the readers read it.
                Dim stext As String = If(IsNumeric(sesong), sesong, "0")
                ' Pads to two digits so that node text always has two digits after the letter, as
                ' the Substring(1, 2) reads expect. For example, "3" becomes "S03" and is read
                ' back as "03", which is 3.
                If Len(stext) = 1 Then
                    stext = "0" & stext
                End If
                TVSesongUpdateraEpisoder(TVSesonger.Nodes.Add("S" & stext), stext)
            Next

            BtnDeleteSerie.Enabled = True
            BtnNySesong.Enabled = True


        Else
            Me.TVSesonger.Nodes.Clear()
            Me.BtnDeleteSerie.Enabled = False
            Me.BtnNySesong.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Each expansion clears and refills the children of an S node from the torrents, so the
    ''' episodes shown are current.
    ''' </summary>
    Private Sub TVSesonger_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TVSesonger.AfterExpand

        Dim vNode As TreeNode = e.Node
        If Not vNode Is Nothing Then
            If vNode.Text.StartsWith("S") Then

                vNode.Nodes.Clear()
                TVSesongUpdateraEpisoder(vNode, vNode.Text.Substring(1, 2))
            End If

        End If
    End Sub

    ''' <summary>
    ''' An E node takes its episode from its own text and its season from its parent node; for
    ''' example, "E07 V" under "S03" gives episode 7 of season 3. The episode's torrents and TvDb
    ''' details are then loaded into the detail panel. An S node only sets the season and switches
    ''' the buttons to season mode.
    ''' </summary>
    Private Sub TVSesonger_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TVSesonger.AfterSelect
        Dim vNode As TreeNode = CType(sender, TreeView).SelectedNode
        If Not vNode Is Nothing Then
            If vNode.Text.StartsWith("E") Then
                SelectedEpisod = Convert.ToInt32(vNode.Text.Substring(1, 2))
                SelectedSesong = Convert.ToInt32(vNode.Parent.Text.Substring(1, 2))

                ' Hämta data

                ' Torrents
                Dim torrent As Torrents = New Torrents().GetEpisod(SelectedSerie.id, SelectedSesong, SelectedEpisod)

                ' Tv via TheTvDb
                Dim TvDbEpisod As TvDb.Episode = New TvDb.Episode().GetEpisode(SelectedSerie.id, SelectedSesong, SelectedEpisod)

                PBEpisod.ImageLocation = TvDbEpisod.filename
                PBEpisod.SizeMode = PictureBoxSizeMode.StretchImage

                TBSpoiler.Text = TvDbEpisod.Overview

                ' Skriv ut torrents
                LabelInfo.Text = "Kvalite " & torrent.Torrent.Count & vbNewLine & torrent.File & vbNewLine

                ' Only torrents with a non-empty Kvalite get their own line under the count.
                For Each item As Torrent In torrent.Torrent
                    If Not item.Kvalite = "" Then
                        LabelInfo.Text = LabelInfo.Text & item.Kvalite & vbNewLine
                    End If
                Next

                GBEpisod.Text = SelectedSerie.SeriesName & " S" & vNode.Parent.Text.Substring(1, 2) & "E" & vNode.Text.Substring(1, 2) & " - " & torrent.File


                ' An episode that is not marked downloaded ("Ej Nerladdad") cannot be played.
                If Not torrent.Downloaded Then
                    BtnWatch.Enabled = False
                Else
                    BtnWatch.Enabled = True
                End If
                BTNLaddaNed.Enabled = True
                BtnDeleteSesong.Enabled = False
                BtnDeleteEpisod.Enabled = True
            End If

            ' Selecting a season turns off play and download and leaves only season deletion
            ' enabled.
            If vNode.Text.StartsWith("S") Then
                If Not vNode.Text = "" Then
                    SelectedSesong = Convert.ToInt32(vNode.Text.Substring(1, 2))
                End If

                BtnWatch.Enabled = False
                BTNLaddaNed.Enabled = False
                BtnDeleteSesong.Enabled = True
                BtnDeleteEpisod.Enabled = False

            End If


        End If

    End Sub

    Private Sub LLTorrenzUrl_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)


        If TVSesonger.SelectedNode.Text.StartsWith("E") Then
            Dim yInfo As New ProcessStartInfo(e.Link.LinkData.ToString)
            Process.Start(yInfo)
        End If


    End Sub

    ''' <summary>
    ''' Removes the series from three stores, all keyed by SelectedSerie.id: the Serier table, the
    ''' TvDb series data and its torrents. It then reloads the list and empties the tree.
    ''' </summary>
    Private Sub BtnDeleteSerie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeleteSerie.Click
        If LVSerier.SelectedItems.Count = 0 Then
        Else
            


            Dim serie As New Serier

            serie.Delete(SelectedSerie.id)

            Dim TvDbSerie As New TvDb.Serier
            TvDbSerie.Delete(SelectedSerie.id)

            Dim Torrents As New Torrents

            Torrents.Delete(SelectedSerie.id)

            SetLBSerier()

            TVSesonger.Nodes.Clear()
            


        End If
    End Sub

    ''' <summary>
    ''' Both delete handlers do nothing when no series is selected. Otherwise they use the season
    ''' and episode stored by the last tree selection, then rebuild the list and the tree.
    ''' </summary>
    Private Sub BtnDeleteEpisod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeleteEpisod.Click
        If LVSerier.SelectedItems.Count = 0 Then
        Else

            Dim Torrents As New Torrents

            Torrents.Delete(SelectedSerie.id, SelectedSesong, SelectedEpisod)

            SetLBSerier()

            UppdateraTvSesonger(SelectedSerie.id)


        End If
    End Sub

    Private Sub BtnDeleteSesong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeleteSesong.Click
        If LVSerier.SelectedItems.Count = 0 Then
        Else

            Dim Torrents As New Torrents
            Torrents.Delete(SelectedSerie.id, SelectedSesong)

            SetLBSerier()

            UppdateraTvSesonger(SelectedSerie.id)


        End If
    End Sub

    Private Sub CbLaddatNed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbLaddatNed.CheckedChanged

        ' A change with no series or no tree node selected is ignored.
        If LVSerier.SelectedItems.Count = 0 OrElse TVSesonger.SelectedNode Is Nothing Then
        Else

            If TVSesonger.SelectedNode.Text.StartsWith("E") Then
                Dim torrent As Torrents = New Torrents().GetEpisod(SelectedSerie.id, SelectedSesong, SelectedEpisod)
                torrent.Downloaded = CbLaddatNed.Checked
                torrent.Update()

            ElseIf TVSesonger.SelectedNode.Text.StartsWith("S") Then

                ' For a selected season, every child episode node gets the same state. The number
                ' is taken back from the node text: "E07 V" loses "E" and " V", leaving "07",
                ' which is 7.
                For Each Episod In TVSesonger.SelectedNode.Nodes

                    Dim torrent = New Torrents().GetEpisod(SelectedSerie.id, SelectedSesong, Convert.ToInt32(Episod.Text.Replace(" (Ej Nerladdad)", "").Replace("E", "").Replace(" V", "")))
                    torrent.Downloaded = CbLaddatNed.Checked
                    torrent.Update()

                Next

            End If

        End If
    End Sub

    
    ''' <summary>
    ''' Enter goes through BTNAdd, so the same guards on empty text and busy workers apply.
    ''' </summary>
    Private Sub TbNewSerie_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TbNewSerie.KeyDown
        If e.KeyCode = Keys.Enter Then
            BTNAdd.PerformClick()
        End If
    End Sub

    Private Sub BtnNewMovie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNewMovie.Click
        ' An empty title is ignored; otherwise the movie is created with the current time as
        ' Skapad.
        If TBNewMovie.Text = "" Then
            Exit Sub

        End If
        Dim m As New Movie
        m.Titel = TBNewMovie.Text
        m.Skapad = DateTime.Now

        m.CreateNew()

        SetLbMovies()
        TBNewMovie.Text = ""

    End Sub

    Private Sub BtnDeleteMovie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeleteMovie.Click
        Dim M As New Movie
        ' Deletes the movie selected in LBFindedMovies; when nothing is selected, SelectedMovie is
        ' "".
        M.Delete(SelectedMovie)
        SetLbMovies()


    End Sub
#End Region

#Region "Metoder"
    ''' <summary>
    ''' Rebuilds LVSerier with columns for name, latest S and E, and either the next air date or
    ''' "Slut". Each item's Tag holds its TvDb.Serier for LVSerier_SelectedIndexChanged.
    ''' </summary>
    Public Sub SetLBSerier()
        LVSerier.Items.Clear()
        For Each Serie As TvDb.Serier In New TvDb.Serier().GetAll

            Dim item As ListViewItem = LVSerier.Items.Add(Serie.SeriesName)

            ' Hämta Sesong och Episod

            Dim lastTorrent As Torrents = (From x As Torrents In New Torrents().GetBySerieId(Serie.id)
                                            Where x.Antal <> Nothing).LastOrDefault()

            If Not lastTorrent Is Nothing Then
                item.SubItems.Add("S" & lastTorrent.Sesong)
                item.SubItems.Add("E" & lastTorrent.Episod)

            Else
                item.SubItems.Add("S0")
                item.SubItems.Add("E0")
            End If

            ' Only "Continuing" and "Ended" add a fourth column; any other status leaves it empty.
            If Serie.Status = "Continuing" Then
                Dim KommandeEpisod As TvDb.Episode
                If Not lastTorrent Is Nothing Then
                    ' The next episode is the first torrent after the last one, by season and then
                    ' episode number, that still has no Antal. Its air date is looked up in TvDb.
                    KommandeEpisod = New TorrentWatcher.TvDb.Episode().GetById((From x As Torrents In New Torrents().GetBySerieId(Serie.id) Where x.Antal = Nothing And (CInt(x.Sesong) > CInt(lastTorrent.Sesong) Or CInt(x.Sesong) = CInt(lastTorrent.Sesong) And CInt(x.Episod) > CInt(lastTorrent.Episod)) Select x.EpisodId).FirstOrDefault())

                Else
                    KommandeEpisod = New TvDb.Episode().GetById((From x As Torrents In New Torrents().GetBySerieId(Serie.id) Where x.Antal = Nothing Select x.EpisodId).FirstOrDefault())

                End If
                If Not KommandeEpisod Is Nothing Then
                    ' The date shown is one day after the episode's FirstAired value.
                    item.SubItems.Add(DateAdd("d", 1, KommandeEpisod.FirstAired))

                End If
            ElseIf Serie.Status = "Ended" Then
                item.SubItems.Add("Slut")
            End If


            ' lägg till serie till Lista
            item.Tag = Serie

        Next
    End Sub

    ''' <summary>
    ''' Adds one E node per torrent of the given season, with the number padded to two digits and "
    ''' V" appended for verified sources; "5" verified gives "E05 V".
    ''' </summary>
    Public Sub TVSesongUpdateraEpisoder(ByVal ParentNode As TreeNode, ByVal SerieSesong As Integer)

        If Not SelectedSerie Is Nothing Then
            For Each Item As Torrents In New Torrents().GetEpisoder(SelectedSerie.id, SerieSesong)

                Dim iStr As String = Item.Episod
                If Len(iStr) = 1 Then
                    iStr = "0" & iStr
                End If
                If Item.VerifiedSource = True Then
                    ParentNode.Nodes.Add("E" & iStr & " V")
                Else
                    ParentNode.Nodes.Add("E" & iStr)
                End If

            Next
        End If


    End Sub

    ''' <summary>
    ''' Movies with Antal = 0 go to LBMovies and all others to LBFindedMovies. Only the second list
    ''' feeds SelectedMovie, so only those movies can be downloaded.
    ''' </summary>
    Public Sub SetLbMovies()

        LBMovies.Items.Clear()
        LBFindedMovies.Items.Clear()
        For Each Item As Movie In New Movie().GetAll
            If Item.Antal = 0 Then
                LBMovies.Items.Add(Item.Titel)
            Else
                LBFindedMovies.Items.Add(Item.Titel)
            End If

        Next

    End Sub

    Private Sub SetText(ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Me.TBLogg.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            ' Invoke blocks the worker until the UI thread has written the line.
            Me.Invoke(d, New Object() {[text]})
        Else
            ' Each new line is placed above the existing text, so the newest message is at the
            ' top.
            Me.TBLogg.Text = DateTime.Now & " " & [text] & vbNewLine & TBLogg.Text
        End If
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property SelectedMovie() As String
        Get
            If Not LBFindedMovies.SelectedIndex = -1 Then
                Return LBFindedMovies.SelectedItem.ToString()
            Else
                Return ""

            End If
        End Get

    End Property

    Private _SelectedSerie As TvDb.Serier
    Public Property SelectedSerie() As TvDb.Serier
        Get
            Return _SelectedSerie
        End Get
        Set(ByVal value As TvDb.Serier)
            _SelectedSerie = value
        End Set
    End Property


    Private _SelectedSesong As Integer
    Public Property SelectedSesong() As Integer
        Get
            Return _SelectedSesong
        End Get
        Set(ByVal value As Integer)
            _SelectedSesong = value
        End Set
    End Property

    Private _SelectedEpisod As Integer
    Public Property SelectedEpisod() As Integer
        Get
            Return _SelectedEpisod
        End Get
        Set(ByVal value As Integer)
            _SelectedEpisod = value
        End Set
    End Property

    ''' <summary>
    ''' Written by both workers and read by Timer1_Tick on the UI thread; False means a database
    ''' write is in progress.
    ''' </summary>
    Private _isDbAccessible As Boolean
    Public Property isDbAccessible() As Boolean
        Get
            Return _isDbAccessible
        End Get
        Set(ByVal value As Boolean)
            _isDbAccessible = value
        End Set
    End Property
#End Region

    Private Sub LVSerier_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LVSerier.SelectedIndexChanged
        If Not LVSerier.SelectedItems.Count = 0 Then
            ' The Tag holds the TvDb.Serier that SetLBSerier stored for this item.
            SelectedSerie = DirectCast(LVSerier.SelectedItems(0).Tag, TvDb.Serier)
            PBSerieBanner.ImageLocation = SelectedSerie.banner
            PBSerieBanner.SizeMode = PictureBoxSizeMode.StretchImage
            LBSkadespelare.Items.Clear()
            ' Actors are stored as one "|"-separated string, and empty pieces are dropped; for
            ' example, "|A|B|" lists A and B.
            For Each skadespelare As String In SelectedSerie.Actors.Split(New Char() {"|"c})

                If Not skadespelare = "" Then
                    LBSkadespelare.Items.Add(skadespelare)
                End If

            Next
        Else
            SelectedSerie = Nothing
        End If

        If Not SelectedSerie Is Nothing Then
            UppdateraTvSesonger(SelectedSerie.id)

        End If

    End Sub

    ''' <summary>
    ''' Finds the local file by series name, season and episode, then starts the player at a fixed
    ''' path. The file path is wrapped in quotes so that spaces in it survive as a single argument.
    ''' </summary>
    Private Sub BtnWatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnWatch.Click
        ' Spela upp file med vlc
        Dim fil As MySeriesFiles = New MySeriesFiles().GetFile(SelectedSerie.SeriesName, SelectedSesong, SelectedEpisod)
        Process.Start("C:\Program Files\VideoLAN\VLC\vlc.exe", """" & fil.File & """")

    End Sub

    ''' <summary>
    ''' e.Argument is the text from TbNewSerie. The series is first fetched into the TvDb data,
    ''' whose id is then saved in a new Serier record with the typed text as its Titel.
    ''' </summary>
    Private Sub BWNewSerie_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWNewSerie.DoWork
        If e.Argument <> "" Then
            isDbAccessible = False
            SetText("Hämtar info om: " & e.Argument.ToString)
            Dim SerieId As Integer

            Dim Serie As New TvDb.Serier

            ' ReportProgress reaches ProgressBar1 through BWNewSerie_ProgressChanged, which runs
            ' on the UI thread.
            BWNewSerie.ReportProgress(2)

            SerieId = Serie.GetNewSerie(e.Argument).id

            BWNewSerie.ReportProgress(50)

            Dim x As Serier = New Serier

            x.Titel = e.Argument
            x.SerieId = SerieId
            x.CreateNew()

            BWNewSerie.ReportProgress(100)

            isDbAccessible = True
        End If

    End Sub


    Private Sub BWNewSerie_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BWNewSerie.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Runs after the new series is stored, so the list can include it, and then clears the input
    ''' box.
    ''' </summary>
    Private Sub BWNewSerie_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWNewSerie.RunWorkerCompleted
        SetLBSerier()
        TbNewSerie.Text = ""


    End Sub


    Private Sub BTNLaddaNed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNLaddaNed.Click
        ' Downloading works only for an episode node; the torrent's Url is opened by the shell's
        ' default handler.
        If Not TVSesonger.SelectedNode Is Nothing AndAlso TVSesonger.SelectedNode.Text.StartsWith("E") Then
            ' Ladda Ned

            Dim vtorrent As Torrents = New Torrents().GetEpisod(SelectedSerie.id, SelectedSesong, SelectedEpisod)

            Dim yInfo As New ProcessStartInfo(vtorrent.Url)
            Process.Start(yInfo)
        End If

    End Sub

    Private Sub BtnIMDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIMDB.Click
        If Not SelectedSerie Is Nothing Then
            ' Builds the series title page address from IMDB_ID and opens it in the default
            ' browser.
            Dim yInfo As New ProcessStartInfo("http://www.imdb.com/title/" & SelectedSerie.IMDB_ID & "/")
            Process.Start(yInfo)
        End If

    End Sub

    Private Sub BtnMovieDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMovieDownload.Click
        If SelectedMovie = "" Then
            Exit Sub

        End If

        ' Looks up the selected movie by title and opens its Url.
        Dim mv As Movie = New Movie().GetByTitle(SelectedMovie)
        Dim yInfo As New ProcessStartInfo(mv.Url)
        Process.Start(yInfo)
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim yInfo As New ProcessStartInfo("http://www.seriesapp.example")
        Process.Start(yInfo)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        ' The lists are reloaded only when the worker refreshed at least one item, so idle runs
        ' every 3 seconds leave the current selection alone.
        If e.Result = "Uppdated" Then
            SetLbMovies()
            SetLBSerier()

        End If

    End Sub
End Class
