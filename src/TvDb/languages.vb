' Fetches the mirror list first, then loads the languages XML from that mirror's path and fills a
' new languages object from the entry named "Svenska". When no such entry exists, its properties
' stay at their defaults. Each call requests both XML documents anew.
Imports System.Xml.Linq

Namespace TvDb
    Public Class languages
        Public Function GetLanguages() As languages
            Dim MySettings As New Settings
            Dim Mirror As Mirror = New Mirror().GetMirrors()
            Dim xDoc As XDocument = XDocument.Load(Mirror.MirrorPath & "/api/" & MySettings.ApiKey & "/languages.xml")
            ' SingleOrDefault gives Nothing when no entry matches and throws when more than one
            ' does.
            Dim xLanguage As XElement = (From LanguageItem In xDoc.Elements("Languages").Elements("Language")
                                     Where LanguageItem.Elements("name").Value = "Svenska"
                                     Select LanguageItem).SingleOrDefault
            Dim MyLanguage As New languages
            If Not xLanguage Is Nothing Then
                MyLanguage.Abbreviation = xLanguage.Elements("abbreviation").Value
                MyLanguage.Id = xLanguage.Elements("id").Value
                MyLanguage.Name = xLanguage.Elements("name").Value
            End If
            Return MyLanguage
        End Function
        Public Property Name() As String
        Public Property Abbreviation() As String
        Public Property Id() As Integer
    End Class
End Namespace
