' Loads the mirror list from thetvdb.com using the configured API key and copies the first
' mirror's id, path and type mask into a new Mirror. The Has properties then read that mask bit by
' bit, and languages.GetLanguages uses MirrorPath as its base address.
Imports System.Xml.Linq
Namespace TvDb
    Public Class Mirror
        Public Function GetMirrors() As Mirror
            Dim MySettings As New Settings
            Dim xDoc As XDocument = XDocument.Load("http://www.thetvdb.com/api/" & MySettings.ApiKey & "/mirrors.xml")
            Dim xMirror = (From MirrorItem In xDoc.Elements("Mirrors").Elements("Mirror")
                           Select MirrorItem Take 1)
            Dim MyMirror As New Mirror
            If xMirror IsNot Nothing Then
                MyMirror.Id = xMirror.Elements("id").Value
                MyMirror.MirrorPath = xMirror.Elements("mirrorpath").Value
                MyMirror.Typemask = xMirror.Elements("typemask").Value
            End If
            Return MyMirror
        End Function
        Public Property Id() As Integer
        Public Property MirrorPath() As String
        ''' <summary>
        ''' Bit 1 marks XML, bit 2 banners and bit 4 zip files; for example 5 gives HasXml and
        ''' HasZip true and HasBanner false.
        ''' </summary>
        Public Property Typemask() As Integer
        ReadOnly Property HasZip As Boolean
            Get
                Return (Typemask And 4) <> 0
            End Get
        End Property
        ReadOnly Property HasBanner As Boolean
            Get
                Return (Typemask And 2) <> 0
            End Get
        End Property
        ReadOnly Property HasXml As Boolean
            Get
                Return (Typemask And 1) <> 0
            End Get
        End Property
    End Class
End Namespace
