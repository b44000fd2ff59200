''' <summary>
''' Checks mGlobals against the test configuration and against a log under data/log in the working
''' directory. A missing setting reads as Nothing, each mWriteLog call adds one line, and a call
''' made while the file is locked must not throw.
''' </summary>
Public Class GlobalsTests
    <Fact>
    Public Sub ReadsSettingsColoursAndWritesTheLog()
        Assert.Equal("www.crm.test", mGlobals.mGetConfigure("WebURL"))
        Assert.Null(mGlobals.mGetConfigure("NoSuchKey"))
        Assert.Equal(Color.FromArgb(255, 255, 128, 0), mGlobals.mGetColor("#FF8000"))
        Directory.CreateDirectory("data/log")
        Dim before As Integer = If(File.Exists("data/log/mylog.txt"), File.ReadAllLines("data/log/mylog.txt").Length, 0)
        mGlobals.mWriteLog("first")
        mGlobals.mWriteLog("second")
        Dim lines As String() = File.ReadAllLines("data/log/mylog.txt")
        Assert.Equal(before + 2, lines.Length)
        Assert.Equal("second", lines(lines.Length - 1))
        Using File.Open("data/log/mylog.txt", FileMode.Open, FileAccess.Read, FileShare.None)
            mGlobals.mWriteLog("while the log is locked")
        End Using
    End Sub

    <Fact>
    Public Sub ColourTakesMissingPairsAsZero()
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), mGlobals.mGetColor("#FF"))
        ' Pairs are read from the left: 12 and 34 give 18 and 52, and the lone 5 counts as 0.
        Assert.Equal(Color.FromArgb(255, 18, 52, 0), mGlobals.mGetColor("12345"))
        Assert.Equal(Color.FromArgb(255, 0, 0, 0), mGlobals.mGetColor(""))
        Assert.Equal(Color.FromArgb(255, 0, 0, 0), mGlobals.mGetColor(Nothing))
    End Sub
End Class
