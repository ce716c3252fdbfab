' Holds the database file name and the media folder setting stored in that file. The constructor
' creates db.xml when it is missing, with an empty Serier root and items, Torrentz, Movies and
' Settings sections, and then reads MyFolder. The file name is relative, so it resolves against
' the process's current directory.
Imports System.IO

Public Class Settings
    Public Sub New()
        If Not File.Exists(XmlDb) Then
            'Lag ny database
            Dim Newdoc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing), Nothing)
            Newdoc.Add(New XElement("Serier", New XElement("items", String.Empty), New XElement("Torrentz", String.Empty), New XElement("Movies", String.Empty), New XElement("Settings", String.Empty)))
            Newdoc.Save(XmlDb)
        End If
        Dim xmlDoc As XDocument = XDocument.Load(XmlDb)
        ' This assignment goes through the setter, so constructing a Settings also reloads and
        ' re-saves the file.
        MyFolder = xmlDoc.Elements("Serier").Elements("Settings").Elements("MyFolder").Value
    End Sub
    ''' <summary>
    ''' Field initializers run before the constructor body, so XmlDb already holds its value when
    ''' New checks whether the file exists.
    ''' </summary>
    Public ReadOnly XmlDb As String = "db.xml"
#Region "Properties"
    Private _MyFolder As String
    Public Property MyFolder() As String
        Get
            Return _MyFolder
        End Get
        Set(ByVal value As String)
            Dim xmlDoc As XDocument = XDocument.Load(XmlDb)
            xmlDoc.Elements("Serier").Elements("Settings")(0).SetElementValue("MyFolder", value)
            ' A failed save is ignored, but the in-memory value is still updated below.
            Try
                xmlDoc.Save(XmlDb)
            Catch ex As Exception

            End Try

            _MyFolder = value
        End Set
    End Property
#End Region
End Class
