' Finds media files under the folder held in Settings and wraps each one as a MySeriesFiles that
' keeps its path. GetAllFiles collects every file in the folder tree, and GetFile picks out a
' single episode by matching full paths against a pattern built from title, season and episode.
' Each search creates a new Settings, which loads the folder from the XML database. Only the File
' path feeds the derived Extention and Filename values; the other properties just hold what
' callers store in them.
Imports System.Text.RegularExpressions
Imports System.IO

Public Class MySeriesFiles
    Private _File As String
    Private _SerieTitel As String
    Private _Sesong As String
    Private _Episod As String
    Private _Extensions As String

    Public Function GetAllFiles() As List(Of MySeriesFiles)
        Dim S As New Settings
        Dim FileList As New List(Of MySeriesFiles)
        ' The folder is not checked here, so an empty folder setting or a missing directory makes
        ' DirectoryInfo or GetFiles throw rather than return an empty list.
        Dim di As New IO.DirectoryInfo(S.MyFolder)
        For Each FileInfo In di.GetFiles("*", SearchOption.AllDirectories)
            Dim MyFile As New MySeriesFiles
            MyFile.File = FileInfo.ToString
            FileList.Add(MyFile)
        Next
        Return FileList
    End Function
    Public Function GetFile(ByVal SerieTitel As String, ByVal Sesong As Integer, ByVal episod As Integer) As MySeriesFiles
        Dim S As New Settings
        ' An unset or missing folder returns Nothing before any search, which is the same result
        ' as no match.
        If S.MyFolder = String.Empty Then
            Return Nothing
        End If
        If Not System.IO.Directory.Exists(S.MyFolder) Then
            Return Nothing
        End If
        Dim di As New IO.DirectoryInfo(S.MyFolder)
        ' The title must start right after a path separator (\ on Windows, / under Mono on Linux),
        ' so it can come from a folder name. Season
        ' and episode are inserted unpadded: "Lost", 2, 5 matches "\Lost.S02E05.x264.mkv". A name
        ' ending in "sample" before the extension, such as "Lost.S02E05.sample.mkv", is left out.
        Dim Fil As FileInfo = (From FI In di.GetFiles("*", SearchOption.AllDirectories) Where Regex.IsMatch(FI.FullName, "^.*[\\/]" & SerieTitel & ".*" & Sesong & ".{1,2}" & episod & ".*(?<!sample)\..{3,4}$", RegexOptions.IgnoreCase) Select FI).SingleOrDefault
        If Not Fil Is Nothing Then
            Dim MyFil As New MySeriesFiles
            MyFil.File = Fil.FullName
            Return MyFil
        Else
            Return Nothing
        End If
    End Function


#Region "Properties"
    Property File() As String
        Get
            Return _File
        End Get
        Set(ByVal value As String)
            _File = value
        End Set
    End Property
    ''' <summary>
    ''' Path.GetExtension keeps the leading dot, so "Lost.S02E05.mkv" gives ".mkv", and a path with
    ''' no extension gives an empty string.
    ''' </summary>
    ReadOnly Property Extention() As String
        Get
            Return System.IO.Path.GetExtension(File)
        End Get
    End Property
    ReadOnly Property Filename() As String
        Get
            Return System.IO.Path.GetFileName(File)
        End Get
    End Property

    Property SerieTitel() As String
        Get
            Return _SerieTitel
        End Get
        Set(ByVal value As String)
            _SerieTitel = value
        End Set
    End Property

    Property Sesong() As String
        Get
            Return _Sesong
        End Get
        Set(ByVal value As String)
            _Sesong = value
        End Set
    End Property

    Property Episod() As String
        Get
            Return _Episod
        End Get
        Set(ByVal value As String)
            _Episod = value
        End Set
    End Property

    ''' <summary>
    ''' Unless a value has been set, the getter returns "*.avi;*.mkv", and setting Nothing brings
    ''' that default back.
    ''' </summary>
    Property Extensions() As String
        Get
            Return If(_Extensions, "*.avi;*.mkv")
        End Get
        Set(ByVal value As String)
            _Extensions = value
        End Set
    End Property
#End Region
End Class
