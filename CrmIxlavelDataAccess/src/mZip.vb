Imports System
Imports System.Collections
Imports System.IO
Imports C1.C1Zip

Public Class mZip
    ''' <summary>
    ''' Every method shares this one C1ZipFile, so mOpenZip or mCreateZip must run first, and mClose
    ''' ends the use of that archive.
    ''' </summary>
    Private m_Zip As C1ZipFile = New C1ZipFile
    Public Function mIsZip(ByVal mFileName As String) As String
        ' The Boolean result comes back as the string "True" or "False".
        Return C1ZipFile.IsZipFile(mFileName)
    End Function

    Public Sub mOpenZip(ByRef errmsg As String, ByVal mFileName As String)
        Try
            m_Zip.Open(mFileName)
        Catch
            ' Any failure to open gives the same fixed message, and errmsg is left unchanged on
            ' success.
            errmsg = "无效文件"
        End Try
    End Sub

    Public Sub mCreateZip(ByVal mFilesName As String)
        m_Zip.Create(mFilesName)
    End Sub

    Public Sub mAddFile(ByRef errmsg As String, ByVal mFiles() As String)
        For Each mFileName As String In mFiles
            ' Paths for which mFile.mIsExist is false are skipped without a message.
            If mFile.mIsExist(mFileName) Then
                m_Zip.Entries.Add(mFileName)
            End If
        Next
    End Sub

    Public Sub mExtract(ByVal mFilePath As String, ByRef mExtract As ArrayList)
        Dim errmsg As String
        Dim mFileName As String
        mFile.mCreatePath(mFilePath, errmsg)
        For Each mEntity As C1ZipEntry In m_Zip.Entries
            mFileName = mEntity.FileName
            ' The entry name is joined to mFilePath by plain concatenation, so mFilePath needs a
            ' trailing separator; an entry whose resolved path leaves that folder, such as
            ' "..\x.txt", is neither extracted nor listed.
            If mIsUnderPath(mFilePath, mFilePath & mFileName) Then
                m_Zip.Entries.Extract(mFileName, mFilePath & mFileName)
                mExtract.Add(mFilePath & mFileName)
            End If
        Next
    End Sub

    Private Function mIsUnderPath(ByVal mBase As String, ByVal mTarget As String) As Boolean
        Dim mRoot As String
        If mBase Is Nothing OrElse mBase = "" Then
            mRoot = Directory.GetCurrentDirectory()
        Else
            mRoot = Path.GetFullPath(mBase)
        End If
        ' With the separator, a sibling folder whose name starts with the base's is not inside it.
        If Not mRoot.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            mRoot = mRoot & Path.DirectorySeparatorChar
        End If
        Dim mFull As String = Path.GetFullPath(mTarget)
        If mFull.Length <= mRoot.Length Then
            Return False
        End If
        ' The prefix test ignores case, and a target equal to the folder itself has already failed
        ' the length check above.
        Return String.Compare(mFull, 0, mRoot, 0, mRoot.Length, True) = 0
    End Function

    Public Sub mClose()
        m_Zip.Close()
    End Sub
End Class
