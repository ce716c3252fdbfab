' Supplies fixed settings for the TvDb code and, when constructed, makes sure the local XML store
' exists. The constructor writes an empty skeleton document only when the file is absent, so an
' existing store is left untouched.
Namespace TvDb
    Public Class Settings

        Public ReadOnly Property ApiKey() As String
            Get
                Return "YOUR_TVDB_API_KEY"
            End Get
        End Property

        Public ReadOnly Property XmlDb() As String
            Get
                Return "tvdb.xml"
            End Get
        End Property

        Public ReadOnly Property Language() As String
            Get
                Return "sv"
            End Get
        End Property

        Sub New()
            ' XmlDb is a relative path, so both the existence check and the save resolve against
            ' the current working directory.
            If Not System.IO.File.Exists(XmlDb) Then
                Dim NewDocument As New XDocument(New XDeclaration("1.0", "utf-8", Nothing))
                With NewDocument
                    ' The skeleton has a root Serier element with a TvDb child holding empty
                    ' Serier and Episodes containers.
                    .Add(New XElement("Serier",
                                      New XElement("TvDb",
                                                   New XElement("Serier", ""),
                                                   New XElement("Episodes", "")
                                                   )
                                      )
                         )
                End With
                NewDocument.Save(XmlDb)
            End If
        End Sub
    End Class
End Namespace
