''' <summary>
''' Exercises mFile's helpers in a fresh temporary directory for each test instance. Errors come
''' back through a ByRef string that stays empty on success, and readers and writers come back
''' through ByRef arguments that the caller must close. The tests cover creating nested folders,
''' writing, sizing, finding, copying, reading and deleting, overwriting versus appending, and how
''' missing files and failed copies are reported.
''' </summary>
Public Class FileTests
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "crmfile" & Guid.NewGuid().ToString("N"))

    <Fact>
    Public Sub CreatesWritesFindsCopiesAndDeletes()
        Dim err As String = ""
        mFile.mCreatePath(Path.Combine(dir, "sub"), err)
        Dim f As String = Path.Combine(dir, "sub", "note.txt")
        mFile.mWrite(f, "hello", err)
        Assert.Equal("", err)
        ' Five bytes for "hello" means mWrite adds no byte order mark or line ending.
        Assert.Equal(5L, mFile.mGetSize(f))
        Assert.Equal("note", mFile.mGetFileNameNoExt(f))
        Assert.Equal(".txt", mFile.mGetFileType(f))
        Dim found As String = ""
        mFile.mFind(dir, "note.txt", found)
        Assert.Equal(f, found)
        Dim copy As String = Path.Combine(dir, "copy.txt")
        mFile.mCopy(f, copy, err)
        Assert.True(mFile.mIsExist(copy))
        Dim sr As StreamReader = Nothing
        mFile.mRead(copy, sr, err)
        Assert.Equal("hello", sr.ReadToEnd())
        sr.Close()
        mFile.mDelete(copy, err)
        Assert.False(mFile.mIsExist(copy))
        Assert.Equal("", err)
    End Sub

    <Fact>
    Public Sub WriteReplacesAndStreamsAppend()
        Dim err As String = ""
        mFile.mCreatePath(dir, err)
        Dim f As String = Path.Combine(dir, "a.txt")
        mFile.mWrite(f, "long text", err)
        mFile.mWrite(f, "xy", err)
        Assert.Equal("xy", File.ReadAllText(f))
        Dim sw As StreamWriter = Nothing
        mFile.mWriteFlow(f, sw, err)
        sw.Write("one")
        sw.Close()
        mFile.mAppendFlow(f, sw, err, System.Text.Encoding.UTF8)
        sw.Write("二")
        sw.Close()
        Assert.Equal("one二", File.ReadAllText(f))
        Assert.Equal("", err)
    End Sub

    <Fact>
    Public Sub MissingFilesAndFailuresAreReported()
        Dim err As String = ""
        mFile.mCreatePath(dir, err)
        Assert.Null(mFile.mFindFile(dir, "none.txt"))
        Dim f As String = Path.Combine(dir, "new.txt")
        Dim sr As StreamReader = Nothing
        ' Reading a missing file yields an empty reader and leaves the file created, as the next
        ' assertions show.
        mFile.mRead(f, sr, err)
        Assert.Equal("", sr.ReadToEnd())
        sr.Close()
        Assert.True(mFile.mIsExist(f))
        mFile.mCopy(f, f, err)
        Assert.NotEqual("", err)
        ' err still holds the failed self-copy's message, so a fresh string is needed to see
        ' whether the next copy fails on its own.
        Dim err2 As String = ""
        mFile.mCopy(Path.Combine(dir, "none.txt"), Path.Combine(dir, "x.txt"), err2)
        Assert.NotEqual("", err2)
        Assert.False(mFile.mIsExist(Path.Combine(dir, "x.txt")))
    End Sub
End Class
