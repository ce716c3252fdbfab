''' <summary>
''' Maps the "item" elements under Serier/Movies in the XML file at Settings.XmlDb to Movie objects,
''' and writes them back. Each method loads the whole file again, and the writers save it straight
''' away, so no document is kept between calls. The instance's properties carry the data for
''' CreateNew and Update. The title acts as the key for lookup, update and delete. UpdateMovie
''' queries a torrentz.com RSS feed by title at most every six hours, stores the hit count and
''' search URL through Update, and shows a balloon tip when there are hits.
''' </summary>
Public Class Movie
    Public Function GetByTitle(ByVal MovieTitel As String) As Movie
        Dim S As New Settings()
        Dim Db As XDocument = XDocument.Load(S.XmlDb)

        ' SingleOrDefault gives Nothing when no title matches, and then an empty Movie with
        ' default values is returned. If two items share the title, it throws instead.
        Dim mov = (From m In Db.Elements("Serier").Elements("Movies").Elements("item") _
                   Where m.Elements("Titel").Value = MovieTitel _
                   Select m).SingleOrDefault
        Dim Film As New Movie
        If mov IsNot Nothing Then
            Film.Titel = mov.Elements("Titel").Value
            ' Descendants also finds nested elements. Text that is not a date leaves Skapad at
            ' Nothing, which for DateTime is DateTime.MinValue.
            If IsDate(mov.Descendants("Skapad").Value) Then
                Film.Skapad = mov.Descendants("Skapad").Value
            Else
                Film.Skapad = Nothing
            End If
            If IsDate(mov.Descendants("Uppdaterad").Value) Then
                Film.Uppdaterad = mov.Descendants("Uppdaterad").Value
            Else
                Film.Uppdaterad = Nothing
            End If
            Film.Url = mov.Elements("Url").Value
            ' The IsNumeric guard keeps empty or non-numeric text from being converted. For
            ' example, "" gives 0.
            If IsNumeric(mov.Elements("Antal").Value) Then
                Film.Antal = mov.Elements("Antal").Value
            Else
                Film.Antal = 0
            End If
            ' An empty Downloaded element counts as False. Any other text is converted to Boolean.
            If mov.Elements("Downloaded").Value <> "" Then
                Film.Downloaded = mov.Elements("Downloaded").Value
            Else
                Film.Downloaded = False
            End If
        End If
        Return Film
    End Function
    Public Function GetBevakade() As List(Of Movie)
        Dim S As New Settings()
        Dim Db As XDocument = XDocument.Load(S.XmlDb)

        ' The string values are converted late for these comparisons. Only items whose Downloaded
        ' text converts to False and whose Antal converts to 0 are kept, which are the watched
        ' titles with no hits yet. They are sorted by title.
        Dim mov = From m In Db.Elements("Serier").Elements("Movies").Elements("item") _
                   Where m.Elements("Downloaded").Value = False And m.Elements("Antal").Value = 0 _
                   Order By m.Elements("Titel").Value _
                   Select m
        Dim L As New List(Of Movie)
        ' When nothing matches, an empty list is returned rather than Nothing.
        If mov.Count <> 0 Then
            For Each T As XElement In mov
                Dim M As New Movie
                M.Titel = T.Elements("Titel").Value
                If IsDate(T.Descendants("Skapad").Value) Then
                    M.Skapad = T.Descendants("Skapad").Value
                Else
                    M.Skapad = Nothing
                End If
                If IsDate(T.Descendants("Uppdaterad").Value) Then
                    M.Uppdaterad = T.Descendants("Uppdaterad").Value
                Else
                    M.Uppdaterad = Nothing
                End If
                M.Url = T.Elements("Url").Value
                If IsNumeric(T.Elements("Antal").Value) Then
                    M.Antal = T.Elements("Antal").Value
                Else
                    M.Antal = 0
                End If
                If T.Elements("Downloaded").Value <> "" Then
                    M.Downloaded = T.Elements("Downloaded").Value
                Else
                    M.Downloaded = False
                End If
                L.Add(M)
            Next
        End If
        Return L
    End Function
    Public Function GetAll() As List(Of Movie)
        Dim S As New Settings()
        Dim Db As XDocument = XDocument.Load(S.XmlDb)

        ' Every item is read, sorted by title, and mapped the same way GetBevakade maps its items.
        Dim mov = From m In Db.Elements("Serier").Elements("Movies").Elements("item") _
                   Order By m.Elements("Titel").Value _
                   Select m

        Dim L As New List(Of Movie)
        If mov.Count <> 0 Then
            For Each T As XElement In mov
                Dim M As New Movie
                M.Titel = T.Elements("Titel").Value
                If IsDate(T.Descendants("Skapad").Value) Then
                    M.Skapad = T.Descendants("Skapad").Value
                Else
                    M.Skapad = Nothing
                End If
                If IsDate(T.Descendants("Uppdaterad").Value) Then
                    M.Uppdaterad = T.Descendants("Uppdaterad").Value
                Else
                    M.Uppdaterad = Nothing
                End If
                M.Url = T.Elements("Url").Value
                If IsNumeric(T.Elements("Antal").Value) Then
                    M.Antal = T.Elements("Antal").Value
                Else
                    M.Antal = 0
                End If
                If T.Elements("Downloaded").Value <> "" Then
                    M.Downloaded = T.Elements("Downloaded").Value
                Else
                    M.Downloaded = False
                End If
                L.Add(M)
            Next
        End If
        Return L
    End Function
    Public Sub CreateNew()
        Dim S As New Settings()
        Dim Db As XDocument = XDocument.Load(S.XmlDb)

        ' The new item is added under the first Serier and first Movies element, using this
        ' instance's current property values. Titles are not checked for duplicates, so adding an
        ' existing title makes GetByTitle throw later.
        Db.Elements("Serier").ElementAtOrDefault(0).Elements("Movies").ElementAtOrDefault(0).Add(New XElement("item", New XElement("Titel", Titel), _
                                                                                                               New XElement("Skapad", Skapad), _
                                                                                                               New XElement("Uppdaterad", Uppdaterad), _
                                                                                                               New XElement("Url", Url), _
                                                                                                               New XElement("Antal", Antal), _
                                                                                                               New XElement("Downloaded", Downloaded)))
        Db.Save(S.XmlDb)
    End Sub
    Public Sub Update(ByVal MovieTitel As String)
        Dim S As New Settings()
        Dim Db As XDocument = XDocument.Load(S.XmlDb)
        ' First throws if no item has this title. The lookup uses the old title passed in, so
        ' setting Titel before the call renames the item.
        Dim mov = (From x In Db.Elements("Serier").Elements("Movies").Elements("item") _
                   Where x.Elements("Titel").Value = MovieTitel).First

        mov.Elements("Titel").Value = Titel
        ' Each assignment sets the text of the first matching element. The DateTime values are
        ' converted to text.
        mov.Elements("Skapad").Value = Skapad
        mov.Elements("Uppdaterad").Value = Uppdaterad
        mov.Elements("Url").Value = Url
        mov.Elements("Antal").Value = Antal
        mov.Elements("Downloaded").Value = Downloaded
        Db.Save(S.XmlDb)
    End Sub
    Public Sub Delete(ByVal MovieTitel As String)
        Dim S As New Settings()
        Dim Db As XDocument = XDocument.Load(S.XmlDb)
        ' Every item with the title is removed. When nothing matches, the file is still saved
        ' unchanged.
        Db.Elements("Serier").Elements("Movies").Elements("item").Where(Function(x) x.Elements("Titel").Value = MovieTitel).Remove()
        Db.Save(S.XmlDb)
    End Sub

    Public Property Titel() As String

    Public Property Skapad() As DateTime

    Public Property Uppdaterad() As DateTime

    Dim _Url As String
    Public Property Url() As String
        Get
            ' In VB an empty string equals Nothing here, so Url never returns Nothing.
            If _Url = Nothing Then
                Return ""
            Else
                Return _Url
            End If
        End Get
        Set(ByVal value As String)
            _Url = value
        End Set
    End Property

    Public Property Antal() As Integer

    Public Property Downloaded() As Boolean
    Public Function UpdateMovie(ByVal M As Movie) As Integer
        ' This local shadows the Antal property inside this function. It holds the return value,
        ' which stays 0 when no check runs or nothing is found.
        Dim Antal = 0

        If M.Titel <> "" Then
            ' A movie that was never updated has Uppdaterad at MinValue, so it is always checked.
            ' One updated 3 hours ago is skipped, and one updated 7 hours ago is checked.
            If DateDiff(DateInterval.Hour, M.Uppdaterad, Date.Now) > 6 Then
                ' The title is escaped for the query string, so "Die Hard" becomes "Die%20Hard".
                Dim ms As String = Uri.EscapeDataString(M.Titel)
                Dim xml As XDocument = XDocument.Load("http://www.torrentz.com/feed_movies?q=" & ms)

                Dim filmer = From item In xml.Elements("rss").Elements("channel").Elements("item")
                             Select item

                ' Count runs the query again over the loaded feed. M is saved through Update under
                ' its own title, so an item with that title must already exist in the file.
                If filmer.Count <> 0 Then
                    M.Url = "http://www.torrentz.com/movies?q=" & ms
                    M.Antal = filmer.Count()
                    Antal = M.Antal
                    M.Uppdaterad = Date.Now
                    M.Update(M.Titel)
                    Form1.NotifyIcon1.BalloonTipTitle = "Hittade en ny film"
                    Form1.NotifyIcon1.BalloonTipText = "Hittade " & M.Titel
                    ' The balloon is asked to show for 10000 ms.
                    Form1.NotifyIcon1.ShowBalloonTip(10000)
                Else
                    ' The timestamp is refreshed even with no hits, so the title is not queried
                    ' again for another six hours.
                    M.Uppdaterad = Date.Now
                    M.Update(M.Titel)
                End If
            End If
        End If
        Return Antal
    End Function
End Class
