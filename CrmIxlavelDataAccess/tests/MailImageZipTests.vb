''' <summary>
''' Covers mEmail building and sending a message, mImage storing an upload with its thumbnail,
''' ValidateCode's random text, mZip writing and extracting archives, and CommonClass selecting a
''' list item. Mail results are read back through System.Web.Mail, stored images land under data/img
''' in the working directory, and zip work uses a fresh temporary folder for each test instance.
''' </summary>
Public Class MailImageZipTests
    ''' <summary>
    ''' Ends with a separator so that file names can be appended with &amp;.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "crmzip" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    Private Function NewMail() As mEmail
        Dim em As New mEmail
        em.mFrom = "crm@crm.test"
        em.mTo = "user@crm.test"
        em.mSubject = "Quote 42"
        em.mBody = "Your quote is ready."
        em.mUser = "crm"
        em.mPriority = "high"
        Return em
    End Function

    <Fact>
    Public Sub BuildsTheMail()
        Dim em As mEmail = NewMail()
        Dim msg As MailMessage = Nothing
        em.mGetMail(msg)
        Assert.Equal("user@crm.test", msg.To)
        Assert.Equal("Quote 42", msg.Subject)
        Assert.Equal("Your quote is ready.", msg.Body)
        Assert.Equal(MailPriority.High, msg.Priority)
        Assert.Equal(MailFormat.Html, msg.BodyFormat)
        ' mUser goes into the CDO send-user field of the message.
        Assert.Equal("crm", msg.Fields("http://schemas.microsoft.com/cdo/configuration/sendusername"))
        ' The priority match is case-sensitive: only "high" gives High, and "High" falls through
        ' to Low.
        em.mPriority = "High"
        em.mGetMail(msg)
        Assert.Equal(MailPriority.Low, msg.Priority)
    End Sub

    <Fact>
    Public Sub SendsTheMailThroughTheConfiguredServer()
        Dim sink As New SmtpSink
        SmtpMail.SmtpServer = "no.such.host"
        Dim em As mEmail = NewMail()
        em.mSendMail()
        Dim text As String = sink.Message()
        Assert.Null(em.mErrMsg)
        Assert.Contains("user@crm.test", text)
        Assert.Contains("Quote 42", text)
        Assert.Contains("Your quote is ready.", text)
    End Sub

    <Fact>
    Public Sub StoresAnImageWithAHalfSizeThumbnail()
        Dim ms As New MemoryStream
        Using bmp As New Bitmap(40, 20)
            bmp.Save(ms, Imaging.ImageFormat.Png)
        End Using
        ' Rewound so that mInputImage reads the PNG from its start.
        ms.Position = 0
        Dim err As String = ""
        Dim img As New mImage
        img.mInputImage(ms, "7", err)
        Assert.Equal("", err)
        Using large As Drawing.Image = Drawing.Image.FromFile("data/img/7.jpg"), small As Drawing.Image = Drawing.Image.FromFile("data/img/small/7.jpg")
            Assert.Equal(New Size(40, 20), large.Size)
            Assert.Equal(New Size(20, 10), small.Size)
        End Using
        ' Four characters drawn from digits and upper-case letters other than V.
        Assert.Matches("^[0-9A-UW-Z]{4}$", ValidateCode.RndNum(4))
    End Sub

    <Fact>
    Public Sub ZipsAndExtractsFiles()
        Directory.CreateDirectory(dir)
        File.WriteAllText(dir & "a.txt", "alpha")
        File.WriteAllText(dir & "b.txt", "beta")
        Dim z As New mZip
        z.mCreateZip(dir & "files.zip")
        ' The missing none.txt is left out, so extraction later lists only two files.
        z.mAddFile("", New String() {dir & "a.txt", dir & "b.txt", dir & "none.txt"})
        z.mClose()
        ' mIsZip answers with the strings "True" and "False".
        Assert.Equal("True", z.mIsZip(dir & "files.zip"))
        Assert.Equal("False", z.mIsZip(dir & "a.txt"))
        Dim err As String = ""
        z.mOpenZip(err, dir & "files.zip")
        Dim list As New ArrayList
        z.mExtract(dir & "out" & Path.DirectorySeparatorChar, list)
        z.mClose()
        Assert.Equal("", err)
        Assert.Equal(2, list.Count)
        Assert.Equal("beta", File.ReadAllText(dir & "out/b.txt"))
    End Sub

    <Fact>
    Public Sub ExtractsOnlyUnderTheTargetAndRejectsOtherFiles()
        Directory.CreateDirectory(dir)
        Using zip As ZipArchive = ZipFile.Open(dir & "evil.zip", ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("../evil.txt").Open())
                w.Write("x")
            End Using
            Using w As New StreamWriter(zip.CreateEntry("ok.txt").Open())
                w.Write("y")
            End Using
        End Using
        Dim z As New mZip
        Dim err As String = ""
        z.mOpenZip(err, dir & "evil.zip")
        Dim list As New ArrayList
        z.mExtract(dir & "out" & Path.DirectorySeparatorChar, list)
        ' The ../ entry would land outside the target, so only ok.txt is written and listed.
        Assert.Equal(New Object() {dir & "out/ok.txt"}, list.ToArray())
        Assert.False(File.Exists(dir & "evil.txt"))
        ' Without a trailing separator, nothing is written beside the folder as outok.txt.
        z.mExtract(dir & "out", list)
        Assert.False(File.Exists(dir & "outok.txt"))
        File.WriteAllText(dir & "bad.zip", "not a zip")
        z.mOpenZip(err, dir & "bad.zip")
        ' A file that is not a zip gives the message 无效文件 in err.
        Assert.Equal("无效文件", err)
    End Sub

    <Fact>
    Public Sub SelectsTheDropDownItemByValue()
        Dim ddl As New DropDownList
        ddl.Items.Add(New ListItem("北京", "1"))
        ddl.Items.Add(New ListItem("上海", "2"))
        CommonClass.mSetSelect(ddl, "2")
        Assert.Equal(1, ddl.SelectedIndex)
        ' An unknown value leaves the earlier selection in place.
        CommonClass.mSetSelect(ddl, "9")
        Assert.Equal(1, ddl.SelectedIndex)
    End Sub
End Class
