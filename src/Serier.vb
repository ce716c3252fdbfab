''' <summary>
''' Reads and writes series records in the XML database named by Settings, stored as
''' Serier/items/item elements that each hold SerieId, Titel and LastUpdate. Every method creates a
''' new Settings and reloads the file, so nothing is cached between calls, and the write methods
''' save the whole document back. CreateNew and Update write the instance's own SerieId and Titel,
''' so set those before calling them. The read methods turn a non-numeric id into 0 and a date that
''' does not parse into the default DateTime.
''' </summary>
Public Class Serier

    Public Function GetAll() As List(Of Serier)
        Dim S As New Settings
        Dim xmlDoc As XDocument = XDocument.Load(S.XmlDb)
        ' Items are sorted by the text of their Titel element, so the result is in alphabetical
        ' order by title.
        Dim query As IEnumerable(Of XElement) = From item In xmlDoc.Elements("Serier").Elements("items").Elements("item") Order By item.Elements("Titel").Value Select item
        Dim SerieList As New List(Of Serier)
        For Each x In query
            Dim serie As New Serier
            ' Value on an element sequence gives the first element's text, or Nothing when there
            ' is none. Text such as "12" is converted implicitly to the Integer 12, and "abc" or a
            ' missing element becomes 0.
            If IsNumeric(x.Elements("SerieId").Value) Then
                serie.SerieId = x.Elements("SerieId").Value
            Else
                serie.SerieId = 0
            End If
            serie.Titel = x.Descendants("Titel").Value
            If IsDate(x.Descendants("LastUpdate").Value) Then
                serie.LastUpdate = x.Descendants("LastUpdate").Value
            Else
                ' Assigning Nothing to a DateTime stores DateTime.MinValue. CreateNew writes an
                ' empty LastUpdate, so a new record reads back with this value.
                serie.LastUpdate = Nothing
            End If

            SerieList.Add(serie)
        Next
        Return SerieList
    End Function
    Public Function GetById(ByVal SerieId As String) As Serier
        Dim S As New Settings
        Dim xmlDoc As XDocument = XDocument.Load(S.XmlDb)
        Dim query As IEnumerable(Of XElement) = From item In xmlDoc.Elements("Serier").Elements("items").Elements("item") Where _
            item.Elements("SerieId").Value = SerieId Select item
        Dim Serie As New Serier
        ' When no item matches, each Value below yields Nothing, so the result is a Serier with
        ' SerieId 0, no title and MinValue. When several items share the id, the first one's
        ' values are used.
        If Not query Is Nothing Then
            If IsNumeric(query.Elements("SerieId").Value) Then
                Serie.SerieId = query.Elements("SerieId").Value
            Else
                Serie.SerieId = 0
            End If
            Serie.Titel = query.Elements("Titel").Value
            If IsDate(query.Descendants("LastUpdate").Value) Then
                Serie.LastUpdate = query.Descendants("LastUpdate").Value
            Else
                Serie.LastUpdate = Nothing
            End If
        End If
        Return Serie
    End Function
    ''' <summary>
    ''' Returns True when at least one item's Titel text equals the given title.
    ''' </summary>
    Public Function FinnsSerie(ByVal SerieTitel As String) As Boolean
        Dim S As New Settings
        Dim xmlDoc As XDocument = XDocument.Load(S.XmlDb)
        Dim query As IEnumerable(Of XElement) = From item In xmlDoc.Elements("Serier").Elements("items").Elements("item") Where _
            item.Elements("Titel").Value = SerieTitel Select item
        If query.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Sub CreateNew()
        Dim S As New Settings
        Dim xmlDoc As XDocument = XDocument.Load(S.XmlDb)
        ' The record goes into the first items element under the first Serier root. No duplicate
        ' check is made, and FinnsSerie can be called first to test for an existing title.
        Dim xmlFil As XElement = xmlDoc.Elements("Serier").ElementAtOrDefault(0).Elements("items").ElementAtOrDefault(0)
        xmlFil.Add(New XElement("item", New XElement("SerieId", SerieId), New XElement("Titel", Titel), New XElement("LastUpdate", "")))
        xmlDoc.Save(S.XmlDb)
    End Sub
    Public Sub Update(ByVal SerieTitel As String)
        Dim S As New Settings
        Dim xmlDoc As XDocument = XDocument.Load(S.XmlDb)
        ' The item is located by the title passed in and then overwritten with this instance's
        ' SerieId and Titel, so this can rename a series. First throws if no item has that title.
        ' LastUpdate is left unchanged.
        Dim xmFil As XElement = (From item In xmlDoc.Elements("Serier").Elements("items").Elements("item") Where item.Elements("Titel").Value = SerieTitel).First
        xmFil.Elements("SerieId").Value = SerieId
        xmFil.Elements("Titel").Value = Titel
        xmlDoc.Save(S.XmlDb)
    End Sub
    Public Sub Delete(ByVal SerieId As Integer)
        Dim S As New Settings
        Dim xmlDoc As XDocument = XDocument.Load(S.XmlDb)
        ' Every item with a matching id is removed. When none match, the document is saved with no
        ' changes.
        Dim query As IEnumerable(Of XElement) = From item In xmlDoc.Elements("Serier").Elements("items").Elements("item") Where item.Elements("SerieId").Value = SerieId
        query.Remove()
        xmlDoc.Save(S.XmlDb)
    End Sub

#Region "Properties"
    Private _SerieId As Integer
    Public Property SerieId() As Integer
        Get
            Return _SerieId
        End Get
        Set(ByVal value As Integer)
            _SerieId = value
        End Set
    End Property
    Private _Titel As String
    Public Property Titel() As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            _Titel = value
        End Set
    End Property
    Private _LastUpdate As DateTime
    Public Property LastUpdate() As DateTime
        Get
            Return _LastUpdate
        End Get
        Set(ByVal value As DateTime)
            _LastUpdate = value
        End Set
    End Property
#End Region
End Class
