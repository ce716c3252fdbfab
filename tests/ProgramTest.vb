Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs in a new temporary working folder, as the program runs in its own, and drives
' Form1's default instance the way My.Application shows it.
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "tw-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Previous As String = Environment.CurrentDirectory

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    ' Form1 loaded; its update timer is left to the tests that run the background search.
    Protected Function Open() As Form1
        Dim F As Form1 = Global.TorrentWatcher.My.MyProject.Forms.Form1
        F.Show()
        F.TimerUppdate.Stop()
        Return F
    End Function

    Protected Shared Sub Pump(ByVal Done As Func(Of Boolean))
        Dim Until As Date = Date.Now.AddSeconds(60)
        Do Until Done()
            If Date.Now > Until Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ' The user's click, also on the buttons that the designer hides.
    Protected Shared Sub Click(ByVal Control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {EventArgs.Empty})
    End Sub

    ' Types a title into "Bevaka Ny Serie" and presses Ny, as the user adds a series.
    Protected Shared Sub AddSerie(ByVal F As Form1, ByVal Titel As String)
        F.TbNewSerie.Text = Titel
        Click(F.BTNAdd)
        Pump(Function() Not F.BWNewSerie.IsBusy AndAlso F.TbNewSerie.Text = "" AndAlso F.TabControl1.Enabled)
    End Sub

    ' One run of the background search, as TimerUppdate starts it.
    Protected Shared Sub Search(ByVal F As Form1)
        Dim Done As Boolean = False
        Dim Completed As New ComponentModel.RunWorkerCompletedEventHandler(Sub() Done = True)
        AddHandler F.BackgroundWorker1.RunWorkerCompleted, Completed
        F.TimerUppdate.Start()
        Pump(Function() Done)
        F.TimerUppdate.Stop()
        RemoveHandler F.BackgroundWorker1.RunWorkerCompleted, Completed
        Pump(Function() F.TabControl1.Enabled)
    End Sub

    ' Expands each node on the way, as the user opens a season, and selects the last.
    Protected Shared Function Node(ByVal F As Form1, ByVal ParamArray Path() As String) As TreeNode
        Dim Nodes As TreeNodeCollection = F.TVSesonger.Nodes
        Dim Found As TreeNode = Nothing
        For Each Part In Path
            Found = Nodes.Cast(Of TreeNode).Single(Function(N) N.Text = Part)
            Found.Expand()
            Nodes = Found.Nodes
        Next
        F.TVSesonger.SelectedNode = Found
        Return Found
    End Function

    Protected Shared Function Row(ByVal F As Form1, ByVal Name As String) As String()
        Return F.LVSerier.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = Name).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text).ToArray()
    End Function

    ' A series with an episode per {season, episode, hits}, written by the program's own classes.
    Protected Shared Sub Seed(ByVal Id As Integer, ByVal Name As String, ByVal Status As String, ByVal ParamArray Episodes()() As Integer)
        Dim Serie As New TvDb.Serier With {.id = Id, .SeriesID = Id, .SeriesName = Name, .Status = Status, .Actors = "|A|B|"}
        Serie.CreateNew()
        Dim Item As New Serier With {.SerieId = Id, .Titel = Name}
        Item.CreateNew()
        For Each E In Episodes
            Dim Episode As New TvDb.Episode With {.id = Id * 100 + E(0) * 10 + E(1), .seriesid = Id, .SeasonNumber = E(0), .EpisodeNumber = E(1), .FirstAired = #1/10/2008#}
            Episode.CreateNew()
            If E(2) <> 0 Then
                Dim T As Torrents = New Torrents().GetEpisod(Id, E(0), E(1))
                T.Antal = E(2)
                T.Url = "http://www.torrentz.com/tv?q=" & Name
                T.Update()
            End If
        Next
    End Sub

    ' A folder with a Lost S04E13 file among others, as "Min Mapp".
    Protected Function MyFolder(ByVal Name As String, ByVal Episode As String) As String
        Dim Media As String = Path.Combine(Folder, Name)
        Directory.CreateDirectory(Path.Combine(Media, "Lost"))
        File.WriteAllText(Path.Combine(Media, "Lost", Episode), "")
        File.WriteAllText(Path.Combine(Media, "Other.S01E01.avi"), "")
        Dim S As New Settings
        S.MyFolder = Media
        Return Media
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Global.TorrentWatcher.My.MyProject.Forms.Form1 = Nothing
        Environment.CurrentDirectory = Previous
        Directory.Delete(Folder, True)
    End Sub
End Class
