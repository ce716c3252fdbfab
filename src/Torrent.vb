' Reads and appends torrent records in an XML database file whose path comes from Settings.XmlDb.
' GetByEpisodId loads the whole file and maps each Torrent element under the matching item entries
' into Torrent objects. CreateNew builds a Torrent element from the current instance's properties,
' appends it to the matching item and saves the file. Each call reloads the file, so no document
' state is kept between calls.
Imports System.Xml.XPath
Imports System.Xml
Imports System.Xml.Linq
Public Class Torrent

    Private _Titel As String
    Private _Url As String
    Private _Type As String

    Private _TorrentFil As String

    Private _pubDate As Date

    Public Function GetByEpisodId(ByVal EpisodId As Integer) As List(Of Torrent)

        'Hämtar alla Torrent från Xml db filen och returnerar en List(Of Torrent)

        Dim Instellningar As New Settings
        Dim XmlData As XDocument = XDocument.Load(Instellningar.XmlDb)

        ' The query flattens the results: every item whose EpisodId equals the argument
        ' contributes all of its Torrent children. If no item matches, the list comes back empty.
        Dim Q = From T In XmlData.<Serier>.<Torrentz>.<item> Where T.<EpisodId>.Value = EpisodId From X In T.<Torrent> Select X

        Dim Torrents As New List(Of Torrent)

        If Q.Count <> 0 Then
            For Each XMLTorrent As XElement In Q

                Dim T As New Torrent

                T.Titel = XMLTorrent.<Titel>.Value
                T.TorrentFil = XMLTorrent.<TorrentFil>.Value
                T.Url = XMLTorrent.<Url>.Value

                ' A missing or unparseable pubDate leaves the property at the default Date value
                ' instead of throwing.
                If IsDate(XMLTorrent.<pubDate>.Value) Then
                    T.pubDate = XMLTorrent.<pubDate>.Value
                End If

                Torrents.Add(T)
            Next
        End If

        Return Torrents


    End Function
    Public Sub CreateNew(ByVal EpisodId As Integer)

        Dim Instellningar As New Settings
        Dim XmlData As XDocument = XDocument.Load(Instellningar.XmlDb)
        ' Only the first Serier and Torrentz elements are searched. With no matching item, Dbb is
        ' Nothing and the Add below throws a NullReferenceException.
        Dim Dbb = (From X In XmlData.<Serier>(0).<Torrentz>(0).<item> Where X.<EpisodId>.Value = EpisodId).FirstOrDefault


        Dim Torrent As New XElement("Torrent")

        Torrent.Add(New XElement("Titel", Titel))
        Torrent.Add(New XElement("Url", Url))
        Torrent.Add(New XElement("TorrentFil", TorrentFil))
        ' Skapad records the creation time, but GetByEpisodId never reads it back.
        Torrent.Add(New XElement("Skapad", Date.Now))
        Torrent.Add(New XElement("pubDate", pubDate))

        Dbb.Add(Torrent)

        ' Save rewrites the entire file, so concurrent writers can overwrite each other's
        ' additions.
        XmlData.Save(Instellningar.XmlDb)

    End Sub
    Public Property Titel() As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            _Titel = value
        End Set
    End Property
    Public Property Url() As String
        Get
            Return _Url
        End Get
        Set(ByVal value As String)
            _Url = value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
        End Set
    End Property
    ''' <summary>
    ''' The check is case-insensitive, and each tag found is appended on its own line in a fixed
    ''' order. For example, "Show.720p.HDTV.x264" yields "720p", "HDTV" and "X264", each followed by
    ''' a newline. An empty or unset title yields "".
    ''' </summary>
    Public ReadOnly Property Kvalite() As String
        Get
            Dim retValue As String = ""
            If Titel <> "" Then
                If InStr(Titel.ToLower, "DvDrip".ToLower) <> 0 Then
                    retValue = retValue & "DvDrip" & vbNewLine
                End If
                If InStr(Titel.ToLower, "720p".ToLower) <> 0 Then
                    retValue = retValue & "720p" & vbNewLine
                End If
                If InStr(Titel.ToLower, "HDTV".ToLower) <> 0 Then
                    retValue = retValue & "HDTV" & vbNewLine
                End If
                If InStr(Titel.ToLower, "X264".ToLower) <> 0 Then
                    retValue = retValue & "X264" & vbNewLine
                End If
            End If

            Return retValue
        End Get
    End Property
    Public Property TorrentFil() As String
        Get
            Return _TorrentFil
        End Get
        Set(ByVal value As String)
            _TorrentFil = value
        End Set
    End Property
    Public Property pubDate() As Date
        Get
            Return _pubDate
        End Get
        Set(ByVal value As Date)
            _pubDate = value
        End Set
    End Property
End Class
