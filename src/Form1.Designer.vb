<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TbNewSerie = New System.Windows.Forms.TextBox()
        Me.BTNAdd = New System.Windows.Forms.Button()
        Me.TBLogg = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.TBSeriesFolder = New System.Windows.Forms.TextBox()
        Me.BtnSeriesBladdra = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnSeriesSearchMyFolder = New System.Windows.Forms.Button()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.GbSerier = New System.Windows.Forms.GroupBox()
        Me.LBSkadespelare = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnIMDB = New System.Windows.Forms.Button()
        Me.GBEpisod = New System.Windows.Forms.GroupBox()
        Me.TBSpoiler = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PBEpisod = New System.Windows.Forms.PictureBox()
        Me.BtnWatch = New System.Windows.Forms.Button()
        Me.BTNLaddaNed = New System.Windows.Forms.Button()
        Me.PBSerieBanner = New System.Windows.Forms.PictureBox()
        Me.TVSesonger = New System.Windows.Forms.TreeView()
        Me.LabelInfo = New System.Windows.Forms.Label()
        Me.CbLaddatNed = New System.Windows.Forms.CheckBox()
        Me.BtnDeleteSerie = New System.Windows.Forms.Button()
        Me.BtnDeleteEpisod = New System.Windows.Forms.Button()
        Me.BtnDeleteSesong = New System.Windows.Forms.Button()
        Me.BtnNySesong = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerUppdate = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LVSerier = New System.Windows.Forms.ListView()
        Me.CHSerieName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHSesong = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHEpisod = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CMSTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.VisaFönsterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.BtnMovieDownload = New System.Windows.Forms.Button()
        Me.BtnDeleteMovie = New System.Windows.Forms.Button()
        Me.LBFindedMovies = New System.Windows.Forms.ListBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.TbLoggMovies = New System.Windows.Forms.TextBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.LBMovies = New System.Windows.Forms.ListBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TBNewMovie = New System.Windows.Forms.TextBox()
        Me.BtnNewMovie = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.BWNewSerie = New System.ComponentModel.BackgroundWorker()
        Me.GbSerier.SuspendLayout()
        Me.GBEpisod.SuspendLayout()
        CType(Me.PBEpisod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PBSerieBanner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.CMSTray.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TbNewSerie
        '
        Me.TbNewSerie.Location = New System.Drawing.Point(6, 19)
        Me.TbNewSerie.Name = "TbNewSerie"
        Me.TbNewSerie.Size = New System.Drawing.Size(249, 20)
        Me.TbNewSerie.TabIndex = 2
        '
        'BTNAdd
        '
        Me.BTNAdd.Location = New System.Drawing.Point(261, 17)
        Me.BTNAdd.Name = "BTNAdd"
        Me.BTNAdd.Size = New System.Drawing.Size(45, 23)
        Me.BTNAdd.TabIndex = 4
        Me.BTNAdd.Text = "Ny"
        Me.BTNAdd.UseVisualStyleBackColor = True
        '
        'TBLogg
        '
        Me.TBLogg.Location = New System.Drawing.Point(6, 19)
        Me.TBLogg.Multiline = True
        Me.TBLogg.Name = "TBLogg"
        Me.TBLogg.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TBLogg.Size = New System.Drawing.Size(300, 129)
        Me.TBLogg.TabIndex = 5
        '
        'TBSeriesFolder
        '
        Me.TBSeriesFolder.Location = New System.Drawing.Point(73, 520)
        Me.TBSeriesFolder.Name = "TBSeriesFolder"
        Me.TBSeriesFolder.Size = New System.Drawing.Size(165, 20)
        Me.TBSeriesFolder.TabIndex = 6
        '
        'BtnSeriesBladdra
        '
        Me.BtnSeriesBladdra.Location = New System.Drawing.Point(244, 520)
        Me.BtnSeriesBladdra.Name = "BtnSeriesBladdra"
        Me.BtnSeriesBladdra.Size = New System.Drawing.Size(75, 23)
        Me.BtnSeriesBladdra.TabIndex = 7
        Me.BtnSeriesBladdra.Text = "Bläddra..."
        Me.BtnSeriesBladdra.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 523)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Min Mapp:"
        '
        'BtnSeriesSearchMyFolder
        '
        Me.BtnSeriesSearchMyFolder.Location = New System.Drawing.Point(244, 549)
        Me.BtnSeriesSearchMyFolder.Name = "BtnSeriesSearchMyFolder"
        Me.BtnSeriesSearchMyFolder.Size = New System.Drawing.Size(75, 23)
        Me.BtnSeriesSearchMyFolder.TabIndex = 9
        Me.BtnSeriesSearchMyFolder.Text = "Sök"
        Me.BtnSeriesSearchMyFolder.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'GbSerier
        '
        Me.GbSerier.Controls.Add(Me.LBSkadespelare)
        Me.GbSerier.Controls.Add(Me.Label2)
        Me.GbSerier.Controls.Add(Me.BtnIMDB)
        Me.GbSerier.Controls.Add(Me.GBEpisod)
        Me.GbSerier.Controls.Add(Me.PBSerieBanner)
        Me.GbSerier.Controls.Add(Me.TVSesonger)
        Me.GbSerier.Location = New System.Drawing.Point(326, 6)
        Me.GbSerier.Name = "GbSerier"
        Me.GbSerier.Size = New System.Drawing.Size(314, 446)
        Me.GbSerier.TabIndex = 10
        Me.GbSerier.TabStop = False
        Me.GbSerier.Text = "Serieinformation från TheTVDB.com"
        '
        'LBSkadespelare
        '
        Me.LBSkadespelare.FormattingEnabled = True
        Me.LBSkadespelare.Location = New System.Drawing.Point(178, 122)
        Me.LBSkadespelare.Name = "LBSkadespelare"
        Me.LBSkadespelare.Size = New System.Drawing.Size(128, 121)
        Me.LBSkadespelare.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(175, 106)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Skådespelare:"
        '
        'BtnIMDB
        '
        Me.BtnIMDB.Location = New System.Drawing.Point(178, 80)
        Me.BtnIMDB.Name = "BtnIMDB"
        Me.BtnIMDB.Size = New System.Drawing.Size(75, 23)
        Me.BtnIMDB.TabIndex = 19
        Me.BtnIMDB.Text = "IMDB"
        Me.BtnIMDB.UseVisualStyleBackColor = True
        '
        'GBEpisod
        '
        Me.GBEpisod.Controls.Add(Me.TBSpoiler)
        Me.GBEpisod.Controls.Add(Me.Label1)
        Me.GBEpisod.Controls.Add(Me.PBEpisod)
        Me.GBEpisod.Controls.Add(Me.BtnWatch)
        Me.GBEpisod.Controls.Add(Me.BTNLaddaNed)
        Me.GBEpisod.Location = New System.Drawing.Point(6, 250)
        Me.GBEpisod.Name = "GBEpisod"
        Me.GBEpisod.Size = New System.Drawing.Size(300, 187)
        Me.GBEpisod.TabIndex = 18
        Me.GBEpisod.TabStop = False
        Me.GBEpisod.Text = "Episod Information"
        '
        'TBSpoiler
        '
        Me.TBSpoiler.Location = New System.Drawing.Point(9, 126)
        Me.TBSpoiler.Multiline = True
        Me.TBSpoiler.Name = "TBSpoiler"
        Me.TBSpoiler.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TBSpoiler.Size = New System.Drawing.Size(285, 53)
        Me.TBSpoiler.TabIndex = 18
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 110)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Spoiler"
        '
        'PBEpisod
        '
        Me.PBEpisod.Location = New System.Drawing.Point(6, 19)
        Me.PBEpisod.Name = "PBEpisod"
        Me.PBEpisod.Size = New System.Drawing.Size(160, 88)
        Me.PBEpisod.TabIndex = 15
        Me.PBEpisod.TabStop = False
        '
        'BtnWatch
        '
        Me.BtnWatch.Location = New System.Drawing.Point(172, 48)
        Me.BtnWatch.Name = "BtnWatch"
        Me.BtnWatch.Size = New System.Drawing.Size(89, 23)
        Me.BtnWatch.TabIndex = 16
        Me.BtnWatch.Text = "Spela upp"
        Me.BtnWatch.UseVisualStyleBackColor = True
        Me.BtnWatch.Visible = False
        '
        'BTNLaddaNed
        '
        Me.BTNLaddaNed.Location = New System.Drawing.Point(172, 19)
        Me.BTNLaddaNed.Name = "BTNLaddaNed"
        Me.BTNLaddaNed.Size = New System.Drawing.Size(89, 23)
        Me.BTNLaddaNed.TabIndex = 17
        Me.BTNLaddaNed.Text = "Ladda ned"
        Me.BTNLaddaNed.UseVisualStyleBackColor = True
        '
        'PBSerieBanner
        '
        Me.PBSerieBanner.Location = New System.Drawing.Point(6, 19)
        Me.PBSerieBanner.Name = "PBSerieBanner"
        Me.PBSerieBanner.Size = New System.Drawing.Size(300, 55)
        Me.PBSerieBanner.TabIndex = 15
        Me.PBSerieBanner.TabStop = False
        '
        'TVSesonger
        '
        Me.TVSesonger.Location = New System.Drawing.Point(6, 80)
        Me.TVSesonger.Name = "TVSesonger"
        Me.TVSesonger.Size = New System.Drawing.Size(166, 164)
        Me.TVSesonger.TabIndex = 1
        '
        'LabelInfo
        '
        Me.LabelInfo.AutoSize = True
        Me.LabelInfo.Location = New System.Drawing.Point(550, 526)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(39, 13)
        Me.LabelInfo.TabIndex = 17
        Me.LabelInfo.Text = "Label1"
        '
        'CbLaddatNed
        '
        Me.CbLaddatNed.AutoSize = True
        Me.CbLaddatNed.Location = New System.Drawing.Point(443, 526)
        Me.CbLaddatNed.Name = "CbLaddatNed"
        Me.CbLaddatNed.Size = New System.Drawing.Size(80, 17)
        Me.CbLaddatNed.TabIndex = 6
        Me.CbLaddatNed.Text = "Laddat ned"
        Me.CbLaddatNed.UseVisualStyleBackColor = True
        '
        'BtnDeleteSerie
        '
        Me.BtnDeleteSerie.Location = New System.Drawing.Point(680, 503)
        Me.BtnDeleteSerie.Name = "BtnDeleteSerie"
        Me.BtnDeleteSerie.Size = New System.Drawing.Size(89, 23)
        Me.BtnDeleteSerie.TabIndex = 3
        Me.BtnDeleteSerie.Text = "Tabort Serie"
        Me.BtnDeleteSerie.UseVisualStyleBackColor = True
        '
        'BtnDeleteEpisod
        '
        Me.BtnDeleteEpisod.Location = New System.Drawing.Point(348, 548)
        Me.BtnDeleteEpisod.Name = "BtnDeleteEpisod"
        Me.BtnDeleteEpisod.Size = New System.Drawing.Size(89, 23)
        Me.BtnDeleteEpisod.TabIndex = 5
        Me.BtnDeleteEpisod.Text = "Tabort Episod"
        Me.BtnDeleteEpisod.UseVisualStyleBackColor = True
        Me.BtnDeleteEpisod.Visible = False
        '
        'BtnDeleteSesong
        '
        Me.BtnDeleteSesong.Location = New System.Drawing.Point(348, 577)
        Me.BtnDeleteSesong.Name = "BtnDeleteSesong"
        Me.BtnDeleteSesong.Size = New System.Drawing.Size(89, 23)
        Me.BtnDeleteSesong.TabIndex = 4
        Me.BtnDeleteSesong.Text = "Tabort Sesong"
        Me.BtnDeleteSesong.UseVisualStyleBackColor = True
        Me.BtnDeleteSesong.Visible = False
        '
        'BtnNySesong
        '
        Me.BtnNySesong.Enabled = False
        Me.BtnNySesong.Location = New System.Drawing.Point(348, 519)
        Me.BtnNySesong.Name = "BtnNySesong"
        Me.BtnNySesong.Size = New System.Drawing.Size(89, 23)
        Me.BtnNySesong.TabIndex = 0
        Me.BtnNySesong.Text = "Ny sesong"
        Me.BtnNySesong.UseVisualStyleBackColor = True
        Me.BtnNySesong.Visible = False
        '
        'TimerUppdate
        '
        Me.TimerUppdate.Interval = 6000
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LVSerier)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 83)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(314, 206)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bevakade Serier"
        '
        'LVSerier
        '
        Me.LVSerier.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHSerieName, Me.CHSesong, Me.CHEpisod, Me.CHDate})
        Me.LVSerier.FullRowSelect = True
        Me.LVSerier.Location = New System.Drawing.Point(6, 21)
        Me.LVSerier.MultiSelect = False
        Me.LVSerier.Name = "LVSerier"
        Me.LVSerier.Size = New System.Drawing.Size(300, 179)
        Me.LVSerier.TabIndex = 15
        Me.LVSerier.UseCompatibleStateImageBehavior = False
        Me.LVSerier.View = System.Windows.Forms.View.Details
        '
        'CHSerieName
        '
        Me.CHSerieName.Text = "Serie"
        Me.CHSerieName.Width = 128
        '
        'CHSesong
        '
        Me.CHSesong.Text = "Säsong"
        Me.CHSesong.Width = 55
        '
        'CHEpisod
        '
        Me.CHEpisod.Text = "Episod"
        Me.CHEpisod.Width = 47
        '
        'CHDate
        '
        Me.CHDate.Text = "Nästa"
        Me.CHDate.Width = 66
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TBLogg)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 295)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(314, 157)
        Me.GroupBox2.TabIndex = 12
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Logg"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TbNewSerie)
        Me.GroupBox3.Controls.Add(Me.ProgressBar1)
        Me.GroupBox3.Controls.Add(Me.BTNAdd)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(314, 71)
        Me.GroupBox3.TabIndex = 13
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Bevaka Ny Serie"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(6, 46)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(300, 19)
        Me.ProgressBar1.TabIndex = 15
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.ContextMenuStrip = Me.CMSTray
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "TorrentWatcher"
        Me.NotifyIcon1.Visible = True
        '
        'CMSTray
        '
        Me.CMSTray.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VisaFönsterToolStripMenuItem})
        Me.CMSTray.Name = "CMSTray"
        Me.CMSTray.Size = New System.Drawing.Size(145, 26)
        '
        'VisaFönsterToolStripMenuItem
        '
        Me.VisaFönsterToolStripMenuItem.Name = "VisaFönsterToolStripMenuItem"
        Me.VisaFönsterToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.VisaFönsterToolStripMenuItem.Text = "Visa Fönster"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(657, 489)
        Me.TabControl1.TabIndex = 14
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GbSerier)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.BtnDeleteSerie)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(649, 463)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Serier"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Controls.Add(Me.GroupBox6)
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(649, 463)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Filmer"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.BtnMovieDownload)
        Me.GroupBox7.Controls.Add(Me.BtnDeleteMovie)
        Me.GroupBox7.Controls.Add(Me.LBFindedMovies)
        Me.GroupBox7.Location = New System.Drawing.Point(329, 6)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(314, 448)
        Me.GroupBox7.TabIndex = 16
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Filmer som hittats"
        '
        'BtnMovieDownload
        '
        Me.BtnMovieDownload.Location = New System.Drawing.Point(231, 19)
        Me.BtnMovieDownload.Name = "BtnMovieDownload"
        Me.BtnMovieDownload.Size = New System.Drawing.Size(75, 23)
        Me.BtnMovieDownload.TabIndex = 3
        Me.BtnMovieDownload.Text = "Ladda ned"
        Me.BtnMovieDownload.UseVisualStyleBackColor = True
        '
        'BtnDeleteMovie
        '
        Me.BtnDeleteMovie.Location = New System.Drawing.Point(231, 48)
        Me.BtnDeleteMovie.Name = "BtnDeleteMovie"
        Me.BtnDeleteMovie.Size = New System.Drawing.Size(75, 23)
        Me.BtnDeleteMovie.TabIndex = 2
        Me.BtnDeleteMovie.Text = "Tabort Film"
        Me.BtnDeleteMovie.UseVisualStyleBackColor = True
        '
        'LBFindedMovies
        '
        Me.LBFindedMovies.FormattingEnabled = True
        Me.LBFindedMovies.Location = New System.Drawing.Point(6, 19)
        Me.LBFindedMovies.Name = "LBFindedMovies"
        Me.LBFindedMovies.Size = New System.Drawing.Size(219, 420)
        Me.LBFindedMovies.TabIndex = 0
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.TbLoggMovies)
        Me.GroupBox6.Location = New System.Drawing.Point(6, 297)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(314, 157)
        Me.GroupBox6.TabIndex = 16
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Logg"
        '
        'TbLoggMovies
        '
        Me.TbLoggMovies.Location = New System.Drawing.Point(6, 19)
        Me.TbLoggMovies.Multiline = True
        Me.TbLoggMovies.Name = "TbLoggMovies"
        Me.TbLoggMovies.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TbLoggMovies.Size = New System.Drawing.Size(300, 129)
        Me.TbLoggMovies.TabIndex = 5
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.LBMovies)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 62)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(314, 229)
        Me.GroupBox5.TabIndex = 15
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Bevakade Filmer"
        '
        'LBMovies
        '
        Me.LBMovies.FormattingEnabled = True
        Me.LBMovies.Location = New System.Drawing.Point(6, 19)
        Me.LBMovies.Name = "LBMovies"
        Me.LBMovies.Size = New System.Drawing.Size(300, 199)
        Me.LBMovies.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TBNewMovie)
        Me.GroupBox4.Controls.Add(Me.BtnNewMovie)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(314, 50)
        Me.GroupBox4.TabIndex = 14
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Bevaka Ny Film"
        '
        'TBNewMovie
        '
        Me.TBNewMovie.Location = New System.Drawing.Point(6, 19)
        Me.TBNewMovie.Name = "TBNewMovie"
        Me.TBNewMovie.Size = New System.Drawing.Size(240, 20)
        Me.TBNewMovie.TabIndex = 2
        '
        'BtnNewMovie
        '
        Me.BtnNewMovie.Location = New System.Drawing.Point(252, 17)
        Me.BtnNewMovie.Name = "BtnNewMovie"
        Me.BtnNewMovie.Size = New System.Drawing.Size(45, 23)
        Me.BtnNewMovie.TabIndex = 4
        Me.BtnNewMovie.Text = "Ny"
        Me.BtnNewMovie.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.LinkLabel1)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(649, 463)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Om"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(251, 214)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(240, 31)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "seriesapp.example"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(151, 214)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 31)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "©2008"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(6, 19)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(291, 153)
        Me.TextBox1.TabIndex = 5
        '
        'BWNewSerie
        '
        Me.BWNewSerie.WorkerReportsProgress = True
        Me.BWNewSerie.WorkerSupportsCancellation = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 510)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TBSeriesFolder)
        Me.Controls.Add(Me.BtnSeriesBladdra)
        Me.Controls.Add(Me.BtnNySesong)
        Me.Controls.Add(Me.CbLaddatNed)
        Me.Controls.Add(Me.BtnDeleteSesong)
        Me.Controls.Add(Me.BtnSeriesSearchMyFolder)
        Me.Controls.Add(Me.LabelInfo)
        Me.Controls.Add(Me.BtnDeleteEpisod)
        Me.Controls.Add(Me.Label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "TorrentWatcher"
        Me.GbSerier.ResumeLayout(False)
        Me.GbSerier.PerformLayout()
        Me.GBEpisod.ResumeLayout(False)
        Me.GBEpisod.PerformLayout()
        CType(Me.PBEpisod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PBSerieBanner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.CMSTray.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TbNewSerie As System.Windows.Forms.TextBox
    Friend WithEvents BTNAdd As System.Windows.Forms.Button
    Friend WithEvents TBLogg As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TBSeriesFolder As System.Windows.Forms.TextBox
    Friend WithEvents BtnSeriesBladdra As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnSeriesSearchMyFolder As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents GbSerier As System.Windows.Forms.GroupBox
    Friend WithEvents BtnNySesong As System.Windows.Forms.Button
    Friend WithEvents TVSesonger As System.Windows.Forms.TreeView
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BtnDeleteSerie As System.Windows.Forms.Button
    Friend WithEvents TimerUppdate As System.Windows.Forms.Timer
    Friend WithEvents BtnDeleteEpisod As System.Windows.Forms.Button
    Friend WithEvents BtnDeleteSesong As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CbLaddatNed As System.Windows.Forms.CheckBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents CMSTray As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents VisaFönsterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents LBMovies As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TBNewMovie As System.Windows.Forms.TextBox
    Friend WithEvents BtnNewMovie As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TbLoggMovies As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents LBFindedMovies As System.Windows.Forms.ListBox
    Friend WithEvents BtnDeleteMovie As System.Windows.Forms.Button
    Friend WithEvents PBSerieBanner As System.Windows.Forms.PictureBox
    Friend WithEvents LVSerier As System.Windows.Forms.ListView
    Friend WithEvents CHSerieName As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHSesong As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHEpisod As System.Windows.Forms.ColumnHeader
    Friend WithEvents PBEpisod As System.Windows.Forms.PictureBox
    Friend WithEvents BtnWatch As System.Windows.Forms.Button
    Friend WithEvents BWNewSerie As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents CHDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents BTNLaddaNed As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TBSpoiler As System.Windows.Forms.TextBox
    Friend WithEvents GBEpisod As System.Windows.Forms.GroupBox
    Friend WithEvents BtnIMDB As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LBSkadespelare As System.Windows.Forms.ListBox
    Friend WithEvents BtnMovieDownload As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel

End Class
