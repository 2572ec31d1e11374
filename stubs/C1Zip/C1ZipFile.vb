' Stand-in for the zip library C1.C1Zip, which no package registry serves: only the members that
' PriveNia's FrmMain calls. The work itself is handed on to SharpZipLib.
Imports ICSharpCode.SharpZipLib.Zip

Public Class C1ZipFile
    Private zipPath As String

    Public Property Password As String

    Public Sub Open(ByVal fileName As String)
        zipPath = fileName
    End Sub

    Public ReadOnly Property Entries As C1ZipEntryCollection
        Get
            Return New C1ZipEntryCollection(zipPath, Password)
        End Get
    End Property

    Public Sub Close()
        zipPath = Nothing
    End Sub
End Class

Public Class C1ZipEntryCollection
    Private ReadOnly zipPath As String
    Private ReadOnly password As String

    Friend Sub New(ByVal zipPath As String, ByVal password As String)
        Me.zipPath = zipPath
        Me.password = password
    End Sub

    ' Writes every entry, with its folders, into the given folder.
    Public Sub ExtractFolder(ByVal folder As String)
        Dim zip As New FastZip()
        zip.Password = password
        zip.ExtractZip(zipPath, folder, Nothing)
    End Sub
End Class
