''' <summary>
''' Keeps the record of each TV episode in the XML file named by Settings.XmlDb, stored as item
''' elements under Serier/Torrentz, and finds torrents for episodes that lack them. Every method
''' loads the whole file again and every write saves the whole document back, so an instance holds
''' no cached data. The lookup methods turn item elements into Torrents objects, putting defaults in
''' place of values that are missing or malformed. GetEpisod(Torrents) checks the air date with
''' TvDb, searches the torrentz.com RSS feeds, stores each hit through Torrent.CreateNew and then
''' saves the episode's new Antal and Uppdaterad through Update. New records start with an empty
''' Uppdaterad, so GetAllUpdates returns them before anything else.
''' </summary>
Public Class Torrents
    Public Function GetEpisod(ByVal SerieId As Integer, ByVal SerieSesong As Integer, ByVal SerieEpisod As Integer) As Torrents
        ' ## Liefert Torrent zur episode

        Dim x As XElement
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' SingleOrDefault returns Nothing when no item matches and throws when more than one item
        ' has the same SerieId, Sesong and Episod. The string attributes are compared with the
        ' Integer arguments as numbers.
        x = (From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
             Where T.@SerieId = SerieId And T.@Sesong = SerieSesong And T.@Episod = SerieEpisod _
             Select T).SingleOrDefault

        ' With no match, the returned object keeps its default values, such as SerieId 0, and
        ' GetEpisod(Torrents) returns at once for that case.
        Dim SerieEpisod_ As New Torrents
        If Not x Is Nothing Then
            SerieEpisod_.EpisodId = x.<EpisodId>.Value
            SerieEpisod_.SerieId = x.@SerieId
            ' To avoid an error with old config files
            If IsNumeric(x.@Sesong) = True Then
                SerieEpisod_.Sesong = x.@Sesong
            Else
                SerieEpisod_.Sesong = 0
            End If
            If IsNumeric(x.@Episod) = True Then
                SerieEpisod_.Episod = x.@Episod
            Else
                SerieEpisod_.Episod = 0
            End If
            SerieEpisod_.Url = x.<Url>.Value
            If IsNumeric(x.<Antal>.Value) = True Then
                SerieEpisod_.Antal = x.<Antal>.Value
            Else
                SerieEpisod_.Antal = 0
            End If
            If IsDate(x.<Skapad>.Value) = True Then
                SerieEpisod_.Skapad = x.<Skapad>.Value
            Else
                SerieEpisod_.Skapad = DateTime.Now
            End If
            If IsDate(x.<Uppdaterad>.Value) = True Then
                SerieEpisod_.Uppdaterad = x.<Uppdaterad>.Value
            Else
                ' A missing or unreadable Uppdaterad becomes one day ago. That is more than two
                ' hours back, so GetEpisod(Torrents) will search again for this episode.
                SerieEpisod_.Uppdaterad = DateAdd("d", -1, DateTime.Now)
            End If
            ' Downloaded holds "True" or "False" as text and is converted to Boolean here. An
            ' empty value or a missing element reads as False.
            If x.<Downloaded>.Value <> "" Then
                SerieEpisod_.Downloaded = x.<Downloaded>.Value
            Else
                SerieEpisod_.Downloaded = False
            End If
            SerieEpisod_.File = x.<File>.Value
        End If

        Return SerieEpisod_
    End Function

    Public Function GetEpisoder(ByVal SerieId As Integer, ByVal SerieSesong As Integer) As List(Of Torrents)
        ' ## Liefert die relevante Torrent-Episoden 
        Dim x As Collections.Generic.IEnumerable(Of XElement)
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' The Antal <> 0 filter keeps only episodes that already have at least one torrent found.
        x = From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
             Where T.@SerieId = SerieId And T.@Sesong = SerieSesong And T.<Antal>.Value <> 0 _
             Select T
        Dim Episoder As New List(Of Torrents)
        ' Count runs the lazy query once, and the For Each below runs it again. Both runs use the
        ' document already in memory.
        If x.Count <> 0 Then
            For Each SerieEpisod As XElement In x
                Dim SerieEpisod_ As New Torrents
                SerieEpisod_.EpisodId = SerieEpisod.<EpisodId>.Value
                SerieEpisod_.SerieId = SerieEpisod.@SerieId

                ' To avoid an error with old config files
                If IsNumeric(SerieEpisod.@Sesong) = True Then
                    SerieEpisod_.Sesong = SerieEpisod.@Sesong
                Else
                    SerieEpisod_.Sesong = 0
                End If
                If IsNumeric(SerieEpisod.@Episod) = True Then
                    SerieEpisod_.Episod = SerieEpisod.@Episod
                Else
                    SerieEpisod_.Episod = 0
                End If

                SerieEpisod_.Url = SerieEpisod.<Url>.Value
                If IsNumeric(SerieEpisod.<Antal>.Value) = True Then
                    SerieEpisod_.Antal = SerieEpisod.<Antal>.Value
                Else
                    SerieEpisod_.Antal = 0
                End If
                If IsDate(SerieEpisod.<Skapad>.Value) = True Then
                    SerieEpisod_.Skapad = SerieEpisod.<Skapad>.Value
                Else
                    SerieEpisod_.Skapad = DateTime.Now
                End If
                If IsDate(SerieEpisod.<Uppdaterad>.Value) = True Then
                    SerieEpisod_.Uppdaterad = SerieEpisod.<Uppdaterad>.Value
                Else
                    SerieEpisod_.Uppdaterad = DateAdd("d", -1, DateTime.Now)
                End If
                If SerieEpisod.<Downloaded>.Value <> "" Then
                    SerieEpisod_.Downloaded = SerieEpisod.<Downloaded>.Value
                Else
                    SerieEpisod_.Downloaded = False
                End If
                SerieEpisod_.File = SerieEpisod.<File>.Value
                Episoder.Add(SerieEpisod_)
            Next
        End If

        Return Episoder
    End Function

    Public Function GetBySerieId(ByVal SerieId As Integer) As List(Of Torrents)
        ' ## Liefert die relevante Torrent-Episoden 
        Dim x As Collections.Generic.IEnumerable(Of XElement)
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' The sort is numeric, so episode 10 comes after 9. Convert.ToInt32 treats a missing
        ' attribute as 0, but a value that is not a number throws FormatException during the sort.
        x = From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
            Where T.@SerieId = SerieId _
            Order By Convert.ToInt32(T.@Sesong), Convert.ToInt32(T.@Episod) _
            Select T

        Dim Episoder As New List(Of Torrents)
        If x.Count <> 0 Then
            For Each SerieEpisod As XElement In x
                Dim SerieEpisod_ As New Torrents
                SerieEpisod_.EpisodId = SerieEpisod.<EpisodId>.Value
                SerieEpisod_.SerieId = SerieEpisod.@SerieId

                ' To avoid an error with old config files
                If IsNumeric(SerieEpisod.@Sesong) = True Then
                    SerieEpisod_.Sesong = SerieEpisod.@Sesong
                Else
                    SerieEpisod_.Sesong = 0
                End If
                If IsNumeric(SerieEpisod.@Episod) = True Then
                    SerieEpisod_.Episod = SerieEpisod.@Episod
                Else
                    SerieEpisod_.Episod = 0
                End If

                SerieEpisod_.Url = SerieEpisod.<Url>.Value
                If IsNumeric(SerieEpisod.<Antal>.Value) = True Then
                    SerieEpisod_.Antal = SerieEpisod.<Antal>.Value
                Else
                    SerieEpisod_.Antal = 0
                End If
                If IsDate(SerieEpisod.<Skapad>.Value) = True Then
                    SerieEpisod_.Skapad = SerieEpisod.<Skapad>.Value
                Else
                    SerieEpisod_.Skapad = DateTime.Now
                End If
                If IsDate(SerieEpisod.<Uppdaterad>.Value) = True Then
                    SerieEpisod_.Uppdaterad = SerieEpisod.<Uppdaterad>.Value
                Else
                    SerieEpisod_.Uppdaterad = DateAdd("d", -1, DateTime.Now)
                End If
                If SerieEpisod.<Downloaded>.Value <> "" Then
                    SerieEpisod_.Downloaded = SerieEpisod.<Downloaded>.Value
                Else
                    SerieEpisod_.Downloaded = False
                End If
                SerieEpisod_.File = SerieEpisod.<File>.Value
                Episoder.Add(SerieEpisod_)
            Next
        End If

        Return Episoder
    End Function

    Public Function IsEpisodDownloaded(ByVal SerieId As Integer, ByVal SerieSesong As Integer, ByVal SerieEpisod As Integer) As Boolean
        ' ## Ist eine Torrent-Episode bereits heruntergeladen
        ' ## Rückgabe als boolean
        Dim x As XElement
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' First throws InvalidOperationException when the episode has no item, so callers must
        ' only ask about episodes that are stored.
        x = (From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
        Where T.@SerieId = SerieId And T.@Sesong = SerieSesong And T.@Episod = SerieEpisod _
             Select T).First
        If x.<Downloaded>.Value = "" Then
            Return False
        Else
            ' The text "True" or "False" is converted to Boolean on return.
            Return x.<Downloaded>.Value
        End If
    End Function

    Public Function GetAllUpdates() As List(Of Torrents)
        ' ## Liefert die noch nicht angewandelden Torrent-Episoden 
        Dim x As IEnumerable(Of XElement)
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' Items with an empty or missing Uppdaterad have never been searched. CreateNew always
        ' writes them this way.
        x = From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
             Where T.<Uppdaterad>.Value = "" _
             Select T
        ' The time-based query runs only when no unsearched items are left, so new episodes are
        ' handled first. Example: Antal 0 with Uppdaterad at 10:00 is picked up at 13:30, because
        ' 3.5 hours is more than 2.
        If x.Count = 0 Then
            ' Every Uppdaterad that reaches this query is non-empty. It is still parsed by
            ' Convert.ToDateTime, so a value that is not a date throws here.
            x = From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
   Where T.<Antal>.Value = 0 And DateDiff(DateInterval.Hour, Convert.ToDateTime(T.<Uppdaterad>.Value), DateTime.Now) > 2 _
   Select T
        End If
        Dim Updated As New List(Of Torrents)
        If x.Count <> 0 Then
            For Each SerieEpisod As XElement In x

                Dim SerieEpisod_ As New Torrents
                SerieEpisod_.EpisodId = SerieEpisod.<EpisodId>.Value
                SerieEpisod_.SerieId = SerieEpisod.@SerieId

                ' To avoid an error with old config files
                If IsNumeric(SerieEpisod.@Sesong) = True Then
                    SerieEpisod_.Sesong = SerieEpisod.@Sesong
                Else
                    SerieEpisod_.Sesong = 0
                End If
                If IsNumeric(SerieEpisod.@Episod) = True Then
                    SerieEpisod_.Episod = SerieEpisod.@Episod
                Else
                    SerieEpisod_.Episod = 0
                End If

                SerieEpisod_.Url = SerieEpisod.<Url>.Value
                If IsNumeric(SerieEpisod.<Antal>.Value) = True Then
                    SerieEpisod_.Antal = SerieEpisod.<Antal>.Value
                Else
                    SerieEpisod_.Antal = 0
                End If
                If IsDate(SerieEpisod.<Skapad>.Value) = True Then
                    SerieEpisod_.Skapad = SerieEpisod.<Skapad>.Value
                Else
                    SerieEpisod_.Skapad = DateTime.Now
                End If
                If IsDate(SerieEpisod.<Uppdaterad>.Value) = True Then
                    SerieEpisod_.Uppdaterad = SerieEpisod.<Uppdaterad>.Value
                Else
                    SerieEpisod_.Uppdaterad = DateAdd("d", -1, DateTime.Now)
                End If
                If SerieEpisod.<Downloaded>.Value <> "" Then
                    SerieEpisod_.Downloaded = SerieEpisod.<Downloaded>.Value
                Else
                    SerieEpisod_.Downloaded = False
                End If
                SerieEpisod_.File = SerieEpisod.<File>.Value
                Updated.Add(SerieEpisod_)
            Next
        End If
        Return Updated
    End Function

    ''' <summary>
    ''' Returns 0 on every path. The result of the search is stored through T.Update and the Torrent
    ''' records it creates.
    ''' </summary>
    Public Function GetEpisod(ByVal T As Torrents) As Integer
        ' ## Prüft ob eine Torrent-Episode bereits verfügbar ist
        If T.SerieId = 0 Then
            Return 0
        End If
        ' Episodes that already have torrents (Antal not 0) are never searched again.
        If T.Antal = 0 Then

            Dim SerieEpisoder As IEnumerable(Of XElement)
            ' Searches for an episode at most once every two hours, counted from Uppdaterad.
            If DateDiff(DateInterval.Hour, T.Uppdaterad, DateTime.Now) > 2 Then
                Dim td As New TorrentWatcher.TvDb.Episode
                Dim tsEpisod As TorrentWatcher.TvDb.Episode
                ' The TvDb episode may be Nothing. In that case the air-date check below uses the
                ' current time.
                tsEpisod = td.GetEpisode(T.SerieId, T.Sesong, T.Episod)

                Dim Serie As New Serier
                Dim SerieTitel As String = Serie.GetById(T.SerieId).Titel
                Dim AirDate As DateTime
                If tsEpisod Is Nothing Then
                    AirDate = DateTime.Now
                Else
                    ' A torrent is only expected one day after first airing. Example: FirstAired 5
                    ' March gives an AirDate of 6 March 00:00.
                    AirDate = DateAdd("d", 1, tsEpisod.FirstAired)
                End If

                ' When TvDb had no episode, AirDate equals now, the difference is 0 and the else
                ' branch runs. That branch sets Uppdaterad to now, so the next try comes two hours
                ' later.
                If DateDiff(DateInterval.Hour, AirDate, DateTime.Now) > 0 Then

                    Dim EpisoderSesong As String = T.Sesong
                    ' Pads single digits to two, so season 1, episode 5 builds the query "Title
                    ' S01 E05", while 12 stays as it is.
                    If Len(EpisoderSesong) = 1 Then EpisoderSesong = "0" & EpisoderSesong

                    Dim EpisoderEpisod As String = T.Episod
                    If Len(EpisoderEpisod) = 1 Then EpisoderEpisod = "0" & EpisoderEpisod

                    Dim SerieSuche As String = SerieTitel & " S" & EpisoderSesong & " E" & EpisoderEpisod
                    ' Tries the TV feed first. If it returns no items, the general feed is tried
                    ' next.
                    Dim xmlTorrentz As XDocument = XDocument.Load("http://www.torrentz.com/feed_tv?q=" & Uri.EscapeDataString(SerieSuche))
                    SerieEpisoder = From TQ In xmlTorrentz.Elements("rss").Elements("channel").Elements("item") _
                     Select TQ
                    If SerieEpisoder.Count <> 0 Then
                        ' A Url on the /tv page makes VerifiedSource True. The /search Url set in
                        ' the fallback makes it False. The title in these page Urls is not
                        ' escaped, unlike the feed queries.
                        T.Url = "http://www.torrentz.com/tv?q=" & SerieSuche
                    Else
                        ' Run a new query only in case of problems with the standart query
                        xmlTorrentz = XDocument.Load("http://www.torrentz.com/feed?q=" & Uri.EscapeDataString(SerieSuche))
                        SerieEpisoder = From TQ In xmlTorrentz.Elements("rss").Elements("channel").Elements("item") _
                         Select TQ
                        If SerieEpisoder.Count <> 0 Then
                            T.Url = "http://www.torrentz.com/search?q=" & SerieSuche
                        End If
                    End If
                    ' When both feeds were empty, this test is false and only the timestamp is
                    ' updated below.
                    If SerieEpisoder.Count <> 0 Then
                        For Each SerieEpisod As XElement In SerieEpisoder
                            Dim oTorrent As New Torrent
                            oTorrent.Url = SerieEpisod.<guid>.Value
                            oTorrent.pubDate = SerieEpisod.<pubDate>.Value
                            oTorrent.Titel = SerieEpisod.<title>.Value
                            ' One Torrent record is stored for each feed item, linked to this
                            ' episode by EpisodId.
                            oTorrent.CreateNew(T.EpisodId)
                        Next
                        ' Antal becomes the number of feed items. This excludes the episode from
                        ' later searches and from the GetAllUpdates time query.
                        T.Antal = SerieEpisoder.Count
                        ' Update finds the stored item by SerieId, Sesong and Episod, so those
                        ' values must not change before it is called.
                        T.Uppdaterad = Date.Now
                        T.Update()
                        Form1.NotifyIcon1.BalloonTipTitle = "Hittade en ny episod"
                        Form1.NotifyIcon1.BalloonTipText = "Hittade " & SerieTitel & " S" & EpisoderSesong & "E" & EpisoderEpisod

                        ' The balloon uses the default Form1 instance and stays up for 10000 ms.
                        ' Its text drops the space between season and episode, for example S01E05.
                        Form1.NotifyIcon1.ShowBalloonTip(10000)
                    Else
                        ' No hits. Saving the time moves the next search two hours later.
                        T.Uppdaterad = Date.Now
                        T.Update()
                    End If
                Else
                    ' The air date lies ahead, so Uppdaterad is set to that future time. The
                    ' difference counted at the check above stays negative until two hours after
                    ' that time, so no search is made before then.
                    T.Uppdaterad = AirDate
                    T.Update()
                End If

            End If
        End If

        Return 0
    End Function

    Public Sub CreateNew()
        ' ## Neue Torrent-Episoden hinzufügen 
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' New items are appended under the first Torrentz element inside the first Serier element.
        Dim Episoden As XElement = xmlDoc.Elements("Serier")(0).Elements("Torrentz")(0)
        ' Uppdaterad starts empty and Downloaded starts False, so GetAllUpdates returns this item
        ' first. Skapad takes the time of creation, and VerifiedSource is computed from Url when
        ' the item is written.
        Dim NewEpisod As XElement = <item SerieId=<%= SerieId %> Sesong=<%= Sesong %> Episod=<%= Episod %>>
                                        <EpisodId><%= EpisodId %></EpisodId>
                                        <Antal><%= Antal %></Antal>
                                        <Url><%= Url %></Url>
                                        <VerifiedSource><%= VerifiedSource %></VerifiedSource>
                                        <Skapad><%= Date.Now %></Skapad>
                                        <Uppdaterad></Uppdaterad>
                                        <Downloaded>False</Downloaded>
                                        <File><%= File %></File>
                                    </item>

        Episoden.Add(NewEpisod)
        ' Saving rewrites the whole file with any item added.
        xmlDoc.Save(SettingsData.XmlDb)
    End Sub

    Public Sub Update()
        ' ## Update einer vorhanden Torrent-Episode  
        Dim x As XElement
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' A missing or non-numeric Sesong or Episod is 0, as the readers read it.
        x = (From T In xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item") _
        Where T.@SerieId = SerieId And If(IsNumeric(T.@Sesong), T.@Sesong, "0") = Sesong And If(IsNumeric(T.@Episod), T.@Episod, "0") = Episod _
             Select T).First

        ' To avoid correcting all files
        x.@SerieId = SerieId
        x.@Sesong = Sesong
        x.@Episod = Episod

        x.<EpisodId>.Value = EpisodId
        x.<Url>.Value = Url
        x.<Antal>.Value = Antal
        ' Every field is written back from this object, so an object with defaults, such as one
        ' returned for a missing episode, would overwrite the stored values.
        x.<Skapad>.Value = Skapad
        x.<Uppdaterad>.Value = Uppdaterad
        x.<Downloaded>.Value = Downloaded
        x.<File>.Value = File

        xmlDoc.Save(SettingsData.XmlDb)
    End Sub
    Public Sub Delete(ByVal SerieId As Integer)
        ' ## Löscht die Angabe der Torrent-Episode 
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' Removes every item of the series. Nothing happens when none match.
        xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item").Where(Function(T) T.@SerieId = SerieId).Remove()
        xmlDoc.Save(SettingsData.XmlDb)
    End Sub

    Public Sub Delete(ByVal SerieId As Integer, ByVal SerieSesong As Integer)
        ' ## Löscht die Angabe der Torrent-Episode 
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' Removes all episodes of one season of the series.
        xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item").Where(Function(T) _
                                                          T.@SerieId = SerieId And _
                                                           T.@Sesong = SerieSesong).Remove()
        xmlDoc.Save(SettingsData.XmlDb)
    End Sub

    Public Sub Delete(ByVal SerieId As Integer, ByVal SerieSesong As Integer, ByVal SerieEpisod As Integer)
        ' ## Löscht die Angabe der Torrent-Episode
        Dim xmlDoc As XDocument
        Dim SettingsData As New Settings
        xmlDoc = XDocument.Load(SettingsData.XmlDb)
        ' Removes the item or items matching all three keys.
        xmlDoc.Elements("Serier").Elements("Torrentz").Elements("item").Where(Function(T) _
                                                          T.@SerieId = SerieId And
                                                          T.@Sesong = SerieSesong And
                                                          T.@Episod = SerieEpisod).Remove()
        xmlDoc.Save(SettingsData.XmlDb)
    End Sub
    Public Property EpisodId As Integer
    ' ## Torrent-Episode ID

    Public Property Url As String
        Get
            ' Returns "" instead of Nothing, so callers can use string methods on Url at once.
            ' VerifiedSource relies on this.
            If _Url = Nothing Then
                Return ""
            Else
                Return _Url
            End If
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property
    Private _Url As String
    Public Property Antal As Integer
    Public Property SerieId As Integer

    ''' <summary>
    ''' Season and episode are kept as strings, although the queries compare them with Integer
    ''' values as numbers.
    ''' </summary>
    Public Property Sesong As String
    Public Property Episod As String
    Public Property Skapad As DateTime

    Public Property Uppdaterad As DateTime
    Public Property Downloaded As Boolean
    ''' <summary>
    ''' True only when Url points to a torrentz.com /tv page, which GetEpisod(Torrents) sets when
    ''' the TV feed returned hits.
    ''' </summary>
    Public ReadOnly Property VerifiedSource() As Boolean
        ' True von die Quelle der Torrent-Episode auf was oder wer gebrüft ist
        Get
            If Url <> "" Then
                Return Url.StartsWith("http://www.torrentz.com/tv")
            Else
                Return False
            End If
        End Get

    End Property
    Public Property File As String
    ''' <summary>
    ''' Runs a new lookup on every read and returns a new list each time, so keep the result when it
    ''' is needed more than once.
    ''' </summary>
    Public ReadOnly Property Torrent() As List(Of Torrent)
        Get
            Dim oTorrent As New Torrent
            Return oTorrent.GetByEpisodId(EpisodId)
        End Get
    End Property
End Class
