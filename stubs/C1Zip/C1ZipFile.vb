' Stand-in for ComponentOne's C1.C1Zip, which no registry serves: only the members that
' mZip calls, doing the zip work through System.IO.Compression.
Public Class C1ZipFile
    Private mPath As String

    Public Shared Function IsZipFile(ByVal fileName As String) As Boolean
        Try
            ZipFile.OpenRead(fileName).Dispose()
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub Open(ByVal fileName As String)
        ZipFile.OpenRead(fileName).Dispose()
        mPath = fileName
    End Sub

    Public Sub Create(ByVal fileName As String)
        ZipFile.Open(fileName, ZipArchiveMode.Create).Dispose()
        mPath = fileName
    End Sub

    Public Sub Close()
        mPath = Nothing
    End Sub

    Public ReadOnly Property Entries() As C1ZipEntryCollection
        Get
            If mPath Is Nothing Then Throw New InvalidOperationException("No zip file is open.")
            Return New C1ZipEntryCollection(mPath)
        End Get
    End Property
End Class

Public Class C1ZipEntryCollection
    Implements IEnumerable
    Private ReadOnly mPath As String

    Friend Sub New(ByVal path As String)
        mPath = path
    End Sub

    ' The entry is named after the file alone, without its folder.
    Public Sub Add(ByVal fileName As String)
        Using zip As ZipArchive = ZipFile.Open(mPath, ZipArchiveMode.Update)
            zip.CreateEntryFromFile(fileName, Path.GetFileName(fileName))
        End Using
    End Sub

    Public Sub Extract(ByVal entryName As String, ByVal destFileName As String)
        Using zip As ZipArchive = ZipFile.OpenRead(mPath)
            Dim entry As ZipArchiveEntry = zip.GetEntry(entryName)
            If entry Is Nothing Then Throw New ArgumentException("No entry " & entryName)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(destFileName)))
            entry.ExtractToFile(destFileName, True)
        End Using
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New ArrayList
        Using zip As ZipArchive = ZipFile.OpenRead(mPath)
            For Each entry As ZipArchiveEntry In zip.Entries
                list.Add(New C1ZipEntry(entry.FullName))
            Next
        End Using
        Return list.GetEnumerator()
    End Function
End Class

Public Class C1ZipEntry
    Private ReadOnly mFileName As String

    Friend Sub New(ByVal fileName As String)
        mFileName = fileName
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property
End Class
