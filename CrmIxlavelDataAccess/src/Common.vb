' Shared helpers for a web data-access layer. mGlobals reads appSettings values and appends error
' reports to a text log. mFormat builds HTML fragments for lists, and mFile wraps file-system
' calls, mostly reporting failures through a ByRef errmsg instead of throwing. mExeSQL runs OleDb
' queries and mEmail sends mail through SmtpMail; when the mylog setting is "1", both pass their
' exceptions to mGlobals.mLog. mLog formats the report and hands it to mWriteLog, which opens the
' log through mFile.mAppendFlow. mExeSQL either opens and closes a connection per call, or shares
' one connection from an initializer, through mSqlExe or mSqlSelect calls, to mSqlClose.
Imports Crm_Ixlavel.DataAccess.mFormat
Imports Crm_Ixlavel.DataAccess.mExeSQL
Imports Crm_Ixlavel.DataAccess.mString
Imports Crm_Ixlavel.DataAccess.mGlobals
Imports System.Drawing
Imports System.Web.Mail


''' <summary>
''' 全局函数
''' </summary>
''' <remarks></remarks>
Public Class mGlobals
    ''' <summary>
    ''' Builds a multi-line report from the current request URL, the exception message and stack
    ''' trace, plus other when it is non-empty, and appends it through mWriteLog; it reads
    ''' HttpContext.Current, so it needs to run inside a web request.
    ''' </summary>
    Public Shared Sub mLog(ByVal objErr As Exception, Optional ByVal other As String = "")
        Dim ErrMsg As String = "错误被全局程序获得" & vbCrLf
        ErrMsg &= "错误发生在: " & System.Web.HttpContext.Current.Request.Url.ToString & vbCrLf
        ErrMsg &= "错误信息:" & objErr.Message.ToString() & vbCrLf
        ErrMsg &= "堆栈跟踪:" & objErr.StackTrace.ToString() & vbCrLf
        If other <> "" Then
            ErrMsg &= "其他消息:" & other & vbCrLf
        End If
        mWriteLog(ErrMsg)
    End Sub
    Public Shared Sub mWriteLog(ByVal err As String)
        ' The Email_Path setting is joined to the file name by plain concatenation, so it needs a
        ' trailing path separator; a missing setting yields just mylog.txt, resolved against the
        ' process's current directory.
        Dim mpath As String = mGetConfigure("Email_Path") & "mylog.txt"
        Dim sw As System.IO.StreamWriter
        Dim errmsg As String
        ' mAppendFlow creates the file if needed and opens it for appending with shared read/write
        ' access, so concurrent requests can log; on failure sw stays Nothing.
        mFile.mAppendFlow(mpath, sw, errmsg)
        ' A log that can't be opened is skipped, so the logger itself never fails.
        If IsNothing(sw) Then Exit Sub
        sw.WriteLine(err)
        ' Closing flushes the text and releases the file handle for the next writer.
        sw.Close()
    End Sub
    ''' <summary>
    ''' Reads up to three two-character hex pairs after removing any "#", so "#FF8000" gives r=255,
    ''' g=128, b=0; a pair that is missing because the string is short becomes 0, so "FF8" gives
    ''' (255,0,0).
    ''' </summary>
    Public Shared Function mGetColor(ByVal mColor As String) As Color
        Try
            mColor = mColor.Replace("#", "")
            Dim r As Integer
            Dim g As Integer
            Dim b As Integer
            If mColor.Length >= 2 Then
                ' Val reads the "&H" prefix as hexadecimal and stops at the first non-hex
                ' character, so a pair such as "ZZ" yields 0 instead of throwing.
                r = Val("&H" & Left(mColor, 2))
                ' Dropping the consumed pair lets the next block read the following two
                ' characters.
                mColor = Right(mColor, mColor.Length - 2)
            Else
                r = 0
            End If
            If mColor.Length >= 2 Then
                g = Val("&H" & Left(mColor, 2))
                mColor = Right(mColor, mColor.Length - 2)
            Else
                g = 0
            End If
            If mColor.Length >= 2 Then
                b = Val("&H" & Left(mColor, 2))
                mColor = Right(mColor, mColor.Length - 2)
            Else
                b = 0
            End If
            Return (Color.FromArgb(255, r, g, b))
        Catch ex As Exception
            ' Any exception, such as a Nothing input reaching Replace, falls back to opaque black.
            Return (Color.FromArgb(255, 0, 0, 0))
        End Try
    End Function

    '得到配置文件AppSettings的值
    Public Shared Function mGetConfigure(ByVal mConfigurename As String) As String
        ' A key absent from appSettings returns Nothing, which VB compares equal to "", so checks
        ' like = "1" simply fail.
        Return System.Configuration.ConfigurationSettings.AppSettings(mConfigurename)
    End Function

    '得到物理路径
    Public Shared Function mGetPath(ByVal mPathname As String) As String
        Dim mPath As String = System.Configuration.ConfigurationSettings.AppSettings(mPathname)
        ' The setting holds an application-relative path; MapPath turns it into a physical path
        ' and needs a current HTTP request.
        Return System.Web.HttpContext.Current.Server.MapPath(mPath)
    End Function

    '添加用户访问
    Public Shared Sub mSetEvent(ByVal mUserID As Integer, ByVal mAction As String, ByVal mip As String)
    End Sub

    Public Shared Sub mSetUser(ByVal mUserID As Integer, ByVal mAction As String)
    End Sub

    Public Shared Sub mSetHotSearch(ByVal mKeyWord As String)

    End Sub
End Class
''' <summary>
''' HTML fragment builders for list pages; each method returns markup as a string for the caller to
''' place in a page.
''' </summary>
Public Class mFormat
    ''' <summary>
    ''' Here mPageNum is the page size and mCurRecordNum the number of rows on the current page: 45
    ''' records on page 3 with size 10 and 10 rows shows 21-30, while page 0 marks an empty result
    ''' as 0-0.
    ''' </summary>
    Public Shared Function mPage_items(ByVal mCount As Integer, ByVal mCurpage As Integer, ByVal mPageNum As Integer, ByVal mCurRecordNum As Integer) As String
        Dim mstr As String
        mstr = "满足查询条件"
        mstr = mstr & "共有<font color=red>" & mCount.ToString & "</font>条记录 ,这是第"
        If mCurpage = 0 Then
            mstr = mstr & "0 -"
            mstr = mstr & "0条"
        Else
            mstr = mstr & ((mCurpage - 1) * mPageNum + 1).ToString & "-"
            mstr = mstr & ((mCurpage - 1) * mPageNum + mCurRecordNum).ToString & "条"
        End If
        Return mstr
    End Function

    ''' <summary>
    ''' Here mPageNum is the total page count, unlike in mPage_items; on page 1 of 5 the previous
    ''' label is plain text and the next link calls fNav(2,1), whose second argument gives the
    ''' direction.
    ''' </summary>
    Public Shared Function mPage_pages(ByVal mCurpage As Integer, ByVal mPageNum As Integer) As String
        Dim mstr As String
        If mCurpage > 1 Then
            mstr = "<a href='javascript:fNav(" & (mCurpage - 1).ToString & ",-1)' class=a1>前一页</a>"
        Else
            mstr = "前一页"
        End If
        mstr = mstr & "&nbsp;&nbsp;<B>" & mCurpage.ToString & "</B>/<B>" & mPageNum.ToString & "</B>&nbsp;&nbsp;"
        ' On the last page, or when mCurpage exceeds the count, the next label stays plain text.
        If mCurpage < mPageNum Then
            mstr = mstr & "<a href='javascript:fNav(" & (mCurpage + 1).ToString & ",1)' class=a2>后一页</a>"
        Else
            mstr = mstr & "后一页"
        End If
        Return mstr
    End Function
    '显示生成的星级图片
    Public Shared Function mPage_image(ByVal mScore As Integer) As String
        ' One bright star per point, then dim stars up to position 5: a score of 3 gives three
        ' bright and two dim, 0 gives five dim, and 7 gives seven bright with no dim ones.
        Dim mStar As String
        For j As Integer = 1 To mScore
            mStar = mStar & "<img src=images/star_b.gif>"
        Next
        For j As Integer = mScore + 1 To 5
            mStar = mStar & "<img src=images/star_d.gif>"
        Next
        Return mStar
    End Function
    Public Shared Function mPrice(ByVal Pricesym As String, ByVal Price As Integer) As String
        Dim sPrice As String
        ' A price of 0 shows the negotiable label instead of a number.
        If Price = 0 Then
            sPrice = "面议"
        Else
            ' N2 adds group separators and two decimals under the current culture, so "$" and 1500
            ' give "$1,500.00" under en-US.
            sPrice = Pricesym & String.Format("{0:N2}", Price)
        End If
        Return sPrice
    End Function
    '单号专用
    Public Shared Function mStat(ByVal mStatus As Integer, ByVal smallfs As String) As String
        '---------------------单状态显示程序--------------------
        Dim mStatus1 As String
        ' smallfs is a String compared with the number 1, so VB converts it numerically: "1"
        ' selects the first table and a non-numeric value throws. A status with no matching Case
        ' returns Nothing.
        If smallfs = 1 Then
            Select Case mStatus
                Case 0
                    mStatus1 = "<span style='color:#ff0000'>未发布</span>"
                Case 1
                    mStatus1 = "已发布"
                Case 2
                    mStatus1 = "已回复"
            End Select
        Else
            Select Case mStatus
                Case 1
                    mStatus1 = "<span style='color:#ff0000'>未回复</span>"
                Case 2
                    mStatus1 = "已回复"
            End Select
        End If
        Return mStatus1
    End Function
    ''' <summary>
    ''' Same mapping as mStat but as plain text without the red span, for places where markup is
    ''' unwanted.
    ''' </summary>
    Public Shared Function mStat1(ByVal mStatus As Integer, ByVal smallfs As String) As String
        '---------------------单状态显示程序--------------------
        Dim mStatus1 As String
        If smallfs = 1 Then
            Select Case mStatus
                Case 0
                    mStatus1 = "未发布"
                Case 1
                    mStatus1 = "已发布"
                Case 2
                    mStatus1 = "已回复"
            End Select
        Else
            Select Case mStatus
                Case 1
                    mStatus1 = "未回复"
                Case 2
                    mStatus1 = "已回复"
            End Select
        End If
        Return mStatus1
    End Function
End Class
'处理文件
Public Class mFile
    '取文件大小
    Public Shared Function mGetSize(ByVal mpath As String) As Long
        Dim objfile As New System.IO.FileInfo(mpath)
        ' FileInfo.Length throws when the file does not exist; nothing is caught here.
        Return objfile.Length
    End Function

    Public Shared Function mGetFileNameNoExt(ByVal mPath As String) As String
        Return IO.Path.GetFileNameWithoutExtension(mPath)
    End Function
    ''' <summary>
    ''' Depth-first search: files in mpath are checked before any subfolder, and the first full path
    ''' containing mfilename anywhere wins, so a folder name that contains mfilename matches the
    ''' first file inside it. An exception inside a recursive call is caught there and returns
    ''' Nothing, so an unreadable subfolder is skipped and its siblings are still searched.
    ''' </summary>
    Public Shared Function mFindFile(ByVal mpath As String, ByVal mfilename As String) As String
        Dim realfilename As String
        Try
            For Each subpath As String In IO.Directory.GetFiles(mpath)
                If subpath.IndexOf(mfilename) <> -1 Then
                    realfilename = subpath
                    ' Exit Try leaves the loop at once and goes straight to the Return.
                    Exit Try
                End If
            Next
            For Each subpath As String In IO.Directory.GetDirectories(mpath)
                realfilename = mFindFile(subpath, mfilename)
                If Not realfilename Is Nothing Then Exit Try
            Next
        Catch ex As Exception
        End Try
        Return realfilename
    End Function

    Public Shared Function mGetFileType(ByVal mpath As String) As String
        Return IO.Path.GetExtension(mpath)
    End Function


    '建立目录
    Public Shared Sub mCreatePath(ByVal mpath As String, ByRef errmsg As String)
        ' errmsg is written only on failure, so callers pass it empty and test it afterwards.
        Try
            If Not System.IO.Directory.Exists(mpath) Then
                System.IO.Directory.CreateDirectory(mpath)
            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    '检查目标文件是否存在
    Public Shared Sub mFind(ByVal mpath As String, ByVal mfilename As String, ByRef mrealpath As String)
        ' mrealpath receives the full path of the first match, or Nothing.
        mrealpath = mFindFile(mpath, mfilename)
    End Sub

    '拷贝文件
    Public Shared Sub mCopy(ByVal mspath As String, ByVal mdpath As String, ByRef errmsg As String)
        Dim objfile As New System.IO.FileInfo(mspath)
        Try
            ' CopyTo without the overwrite flag fails when mdpath already exists; that failure,
            ' like a missing source, lands in errmsg.
            objfile.CopyTo(mdpath)
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    '判断文件或文件夹是否存在
    Public Shared Function mIsExist(ByVal mpath As String) As Boolean
        Try
            ' FileInfo.Exists is False for a directory, so only files are reported; a path that
            ' makes FileInfo throw falls through the Catch and returns the Boolean default False.
            Dim objfile As New System.IO.FileInfo(mpath)
            Dim mbool As Boolean = objfile.Exists
            objfile = Nothing
            Return mbool
        Catch ex As Exception
        End Try
    End Function

    '删除文件
    Public Shared Sub mDelete(ByVal mpath As String, ByRef errmsg As String)
        Dim objfile As New System.IO.FileInfo(mpath)
        Try
            ' FileInfo.Delete does nothing for a missing file, so only real failures such as a
            ' locked file set errmsg.
            objfile.Delete()
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    '生成文件，并写入内容
    Public Shared Sub mWrite(ByVal mpath As String, ByVal mvalue As String, ByRef errmsg As String)
        Dim objfile As New System.IO.FileInfo(mpath)
        Try
            ' The old file is removed first and the write proceeds only while errmsg is empty;
            ' Nothing counts as empty, but a non-empty errmsg passed in by the caller also
            ' suppresses the write.
            If objfile.Exists Then mDelete(mpath, errmsg)
            If errmsg = "" Then
                ' CreateText writes UTF-8, whereas the stream methods below default to the system
                ' ANSI code page.
                Dim sw As System.IO.StreamWriter = objfile.CreateText
                sw.Write(mvalue)
                sw.Flush()
                sw.Close()
            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    '读取文件
    '''<summary>
    ''' 读取文件内容
    ''' </summary>
    ''' <param name="mpath">文件路径</param>
    ''' <param name="sr">阅读器</param>
    ''' <param name="mEncoding">字符集，默认为中国</param>
    ''' <param name="errmsg">错误信息</param>
    ''' <remarks></remarks>
    Public Shared Sub mRead(ByVal mpath As String, ByRef sr As System.IO.StreamReader, ByRef errmsg As String, Optional ByVal mEncoding As System.Text.Encoding = Nothing)
        Dim objfile As New System.IO.FileInfo(mpath)
        ' A missing file is created empty first, so the reader always opens and just returns no
        ' text; errmsg is never set here and constructor exceptions propagate. The caller owns sr
        ' and must close it.
        If Not objfile.Exists Then
            Dim fs As System.IO.FileStream = objfile.Create
            fs.Close()
        End If
        If IsNothing(mEncoding) Then
            sr = New System.IO.StreamReader(mpath, System.Text.Encoding.Default)
        Else
            sr = New System.IO.StreamReader(mpath, mEncoding)
        End If
    End Sub

    '通过数据流来写入
    Public Shared Sub mWriteFlow(ByVal mpath As String, ByRef sw As System.IO.StreamWriter, ByRef errmsg As String, Optional ByVal mEncoding As System.Text.Encoding = Nothing)
        Dim objfile As New System.IO.FileInfo(mpath)
        Try
            ' The delete must succeed first, because FileMode.CreateNew below throws if the file
            ' still exists.
            If objfile.Exists Then mDelete(mpath, errmsg)
            If errmsg = "" Then
                ' FileShare.None keeps other readers and writers out until the caller closes sw,
                ' which also closes fs.
                Dim fs As New System.IO.FileStream(mpath, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.None)
                If IsNothing(mEncoding) Then
                    sw = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
                Else
                    sw = New System.IO.StreamWriter(fs, mEncoding)
                End If
            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    '通过数据流在原文件后面追加内容
    Public Shared Sub mAppendFlow(ByVal mpath As String, ByRef sw As System.IO.StreamWriter, ByRef errmsg As String, Optional ByVal mEncoding As System.Text.Encoding = Nothing)

        Try
            Dim objfile As New System.IO.FileInfo(mpath)
            If Not objfile.Exists Then
                Dim fs As System.IO.FileStream = objfile.Create
                fs.Close()
            End If
            ' Append mode positions writes at the end, and ReadWrite sharing lets other handles,
            ' such as concurrent log writers, stay open.
            Dim mstream As New System.IO.FileStream(mpath, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            If IsNothing(mEncoding) Then
                sw = New System.IO.StreamWriter(mstream, System.Text.Encoding.Default)
            Else
                sw = New System.IO.StreamWriter(mstream, mEncoding)
            End If
        Catch ex As Exception
            ' On failure sw keeps whatever the caller passed, usually Nothing, which mWriteLog
            ' checks.
            errmsg = ex.Message.ToString
        End Try
    End Sub

End Class
'数据访问层
Public Class mExeSQL
    ''' <summary>
    ''' Connection string for the self-contained query methods and for mSqlini without an argument;
    ''' the file-based initializers overwrite it.
    ''' </summary>
    Private dsn As String
    ''' <summary>
    ''' Conn and Cmd carry the shared session from an initializer through mSqlExe and mSqlSelect to
    ''' mSqlClose; the self-contained methods also reassign Conn.
    ''' </summary>
    Private Conn As OleDb.OleDbConnection
    Private Cmd As OleDb.OleDbCommand
    ''' <summary>
    ''' When set by the caller, these replace the command the builder would generate for an
    ''' adapter's Update.
    ''' </summary>
    Public mDeleteCommand As OleDb.OleDbCommand
    Public mInsertCommand As OleDb.OleDbCommand
    Public mUpdateCommand As OleDb.OleDbCommand
    ''' <summary>
    ''' SQL run by mSqlExe and mSqlSelect; every failure logs this text, even in methods that take
    ''' their SQL as sSQL.
    ''' </summary>
    Public mSqlStr As String
    Private objtran As OleDb.OleDbTransaction         '定义事务变量
    ''' <summary>
    ''' Each template's {0} receives a file path through String.Format.
    ''' </summary>
    Private Excel8Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 8.0;"
    Private Excel5Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 5.0;"
    Private Excel4Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 4.0;"
    Private Excel3Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 3.0;"
    Private AccessConnstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};"
    Private mlog As Boolean
    ''' <summary>
    ''' The default connection string and the logging switch are read once per instance.
    ''' </summary>
    Public Sub New()
        dsn = mGetConfigure("ConnectionString")
        If mGetConfigure("mylog") = "1" Then mlog = True
    End Sub
    '取DataTable
    Public Function mGetDataTable(ByRef errmsg As String, ByVal sSQL As String) As DataTable
        ' Opens a fresh connection, fills a new table from sSQL and closes it; on failure it
        ' returns Nothing with errmsg set and the connection closed.
        Try
            Dim DT As New DataTable
            Conn = New OleDb.OleDbConnection(dsn)
            Conn.Open()
            Dim DA As New OleDb.OleDbDataAdapter(sSQL, Conn)
            Dim DC As New OleDb.OleDbCommandBuilder(DA)
            If Not IsNothing(mDeleteCommand) Then DA.DeleteCommand = mDeleteCommand
            If Not IsNothing(mInsertCommand) Then DA.InsertCommand = mInsertCommand
            If Not IsNothing(mUpdateCommand) Then DA.UpdateCommand = mUpdateCommand
            DA.Fill(DT)
            Conn.Close()
            Return DT
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not IsNothing(Conn) Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        End Try
    End Function
    '取DataSet
    Public Function mGetDataSet(ByRef errmsg As String, ByVal sSQL As String) As DataSet
        ' Same flow as mGetDataTable, but a batch returning several result sets yields several
        ' tables.
        Try
            Dim DS As New DataSet
            Conn = New OleDb.OleDbConnection(dsn)
            Conn.Open()
            Dim DA As New OleDb.OleDbDataAdapter(sSQL, Conn)
            Dim DC As New OleDb.OleDbCommandBuilder(DA)
            If Not IsNothing(mDeleteCommand) Then DA.DeleteCommand = mDeleteCommand
            If Not IsNothing(mInsertCommand) Then DA.InsertCommand = mInsertCommand
            If Not IsNothing(mUpdateCommand) Then DA.UpdateCommand = mUpdateCommand
            DA.Fill(DS)
            Conn.Close()
            Return DS
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not IsNothing(Conn) Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        End Try
    End Function
    '取DataAdapter
    Public Function mGetDataAdapter(ByRef errmsg As String, ByVal sSQL As String) As OleDb.OleDbDataAdapter
        Try
            Conn = New OleDb.OleDbConnection(dsn)
            Conn.Open()
            Dim DA As New OleDb.OleDbDataAdapter(sSQL, Conn)
            Dim DC As New OleDb.OleDbCommandBuilder(DA)
            If Not IsNothing(mDeleteCommand) Then DA.DeleteCommand = mDeleteCommand
            If Not IsNothing(mInsertCommand) Then DA.InsertCommand = mInsertCommand
            If Not IsNothing(mUpdateCommand) Then DA.UpdateCommand = mUpdateCommand
            ' Closing here is harmless: the adapter's Fill and Update reopen a closed connection
            ' on demand, and the attached command builder supplies write commands for Update.
            Conn.Close()
            Return DA
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not IsNothing(Conn) Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        End Try
    End Function
    '载入Access初始化
    Public Sub mAccessSqlini(ByVal datasource As String)
        ' Opens a session on a database file path at once, for the same sequence as after mSqlini;
        ' mSqlClose must follow.
        dsn = String.Format(AccessConnstr, datasource)
        Conn = New OleDb.OleDbConnection(dsn)
        Conn.Open()
        Cmd = New OleDb.OleDbCommand
        Cmd.Connection = Conn
    End Sub
    '载入Excel初始化
    Public Sub mExcelSqlini(ByRef errmsg As String, ByVal ver As String, ByVal datasource As String)
        ' Any ver other than "8", "5", "4" or "3" leaves dsn as it was, normally the configured
        ' string; errmsg is never set and open failures throw.
        Select Case ver
            Case "8"
                dsn = String.Format(Excel8Connstr, datasource)
            Case "5"
                dsn = String.Format(Excel5Connstr, datasource)
            Case "4"
                dsn = String.Format(Excel4Connstr, datasource)
            Case "3"
                dsn = String.Format(Excel3Connstr, datasource)
        End Select
        Conn = New OleDb.OleDbConnection(dsn)
        Conn.Open()
        Cmd = New OleDb.OleDbCommand
        Cmd.Connection = Conn
    End Sub
    '初始化
    Public Sub mSqlini(Optional ByVal connstr As String = "-1")
        ' "-1" is the sentinel for the configured dsn; any other string serves this session only,
        ' without changing dsn.
        If connstr <> "-1" Then
            Conn = New OleDb.OleDbConnection(connstr)
        Else
            Conn = New OleDb.OleDbConnection(dsn)
        End If
        Conn.Open()
        Cmd = New OleDb.OleDbCommand
        Cmd.Connection = Conn
        ' CommandTimeout is in seconds, so a statement may run about 16 minutes before timing out.
        Cmd.CommandTimeout = 1000
    End Sub
    '更新、插入、删除
    Public Sub mSqlExe(ByRef errmsg As String, Optional ByRef mvalue As String = "-99")
        ' Needs a prior initializer call, and mSqlStr set before each call.
        Cmd.CommandText = mSqlStr
        Try
            ' "-99", the default when the argument is omitted, runs a non-query; any other value,
            ' including Nothing, runs ExecuteScalar and writes the first column of the first row
            ' back into mvalue through mTrim1.
            If mvalue = "-99" Then
                Cmd.ExecuteNonQuery()
            Else
                mvalue = mTrim1(Cmd.ExecuteScalar)
            End If
        Catch ex As Exception
            ' On failure mvalue keeps its input value and errmsg holds the message.
            errmsg = ex.Message.ToString
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        Finally
        End Try
    End Sub
    '查询
    Public Sub mSqlSelect(ByRef errmsg As String, ByRef Rmd As OleDb.OleDbDataReader, Optional ByRef mvalue As String = "-99")
        Cmd.CommandText = mSqlStr
        Try
            ' Any mvalue other than "-99" only switches to SingleRow behavior; mvalue itself is
            ' never written.
            If mvalue <> "-99" Then
                Rmd = Cmd.ExecuteReader(CommandBehavior.SingleRow)
            Else
                ' The reader uses the shared connection, so it must be consumed before mSqlClose,
                ' which ends it.
                Rmd = Cmd.ExecuteReader()
            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        Finally
        End Try
    End Sub
    '更新数据表
    Public Sub mSqlUpdateTable(ByRef errmsg As String, ByRef DT As DataTable)
        Try
            ' The 1=2 filter returns no rows but gives the builder the table schema, so
            ' DT.TableName must be a real table name, and generated update and delete commands
            ' need a primary key.
            Dim mstr As String = "select * from " & DT.TableName & " where 1=2 "
            Conn = New OleDb.OleDbConnection(dsn)
            Conn.Open()
            Dim DA As New OleDb.OleDbDataAdapter(mstr, Conn)
            Dim DC As New OleDb.OleDbCommandBuilder(DA)
            If Not IsNothing(mDeleteCommand) Then DA.DeleteCommand = mDeleteCommand
            If Not IsNothing(mInsertCommand) Then DA.InsertCommand = mInsertCommand
            If Not IsNothing(mUpdateCommand) Then DA.UpdateCommand = mUpdateCommand
            ' Update sends each Added, Modified and Deleted row, then accepts the changes in DT.
            DA.Update(DT)
            Conn.Close()
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not IsNothing(Conn) Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        End Try
    End Sub
    '关闭连接
    Public Sub mSqlClose()
        ' Ends the shared session; it throws if no initializer ran, since Cmd is then Nothing.
        Cmd.Dispose()
        Conn.Close()
    End Sub
End Class

''' <summary>
''' Callers fill the public fields and call mSendMail, or call mGetMail to get a built message
''' without sending; after a failed send, mErrMsg holds the reason.
''' </summary>
Public Class mEmail
    Public mFrom As String
    Public mTo As String
    Public mCc As String
    Public mBcc As String
    Public mSubject As String
    Public mBody As String
    ''' <summary>
    ''' Compared case-sensitively with "high" and "normal"; anything else means low.
    ''' </summary>
    Public mPriority As String
    Public mSmtpServer As String
    ''' <summary>
    ''' Comma-separated attachment file paths; entries are not trimmed, so text after a comma keeps
    ''' its leading spaces.
    ''' </summary>
    Public Att As String
    Public mUser As String
    Public mPass As String
    Public mBodyFormat As MailFormat = MailFormat.Html
    Public mBodyEncoding As System.Text.Encoding = System.Text.Encoding.Default

    '初始化化。
    Private mailMsg As MailMessage

    Public mErrMsg As String

    '定义合法邮件地址确认函数。
    Private Function ValidateEmailAddress(ByVal txt As String) As Boolean
        If (txt.Length = 0) Then
            Return (False)
        End If
        If (txt.IndexOf(".") = -1 Or txt.IndexOf("@") = -1) Then
            Return (False)
        End If
        Return (True)
    End Function

    '增加邮件内容头
    Private Sub mAddHead(ByRef s As String)
        s = Replace(s, "<html>", "")
        s = Replace(s, "</html>", "")
        s = "<html>" & s & "</html>"
    End Sub


    '组装好邮件的信头------------------------------------------------------------------------------
    Private Sub mCreateEmail(ByRef sMail As MailMessage)

        '添加附件------------------------------------------------------
        If Att <> "" Then
            Dim arrstr As String() = Att.Split(",")
            For Each sStr As String In arrstr
                sMail.Attachments.Add(New MailAttachment(sStr))
            Next
        End If
        With sMail
            ' Clearing headers drops any left on a reused message before the fields below are
            ' applied.
            .Headers.Clear()

            .BodyEncoding = mBodyEncoding

            .BodyFormat = mBodyFormat '设置传送内容的格式 HTML or text
            '从指定的电子邮件账号传送。
            .From = mFrom
            '传送到指定的电子邮件账号。
            .To = mTo
            .Cc = mCc
            .Bcc = mBcc
            '邮件主题。
            .Subject = mSubject
            '邮件内容。
            .Body = mBody

            '邮件优先级，设置优先权分别为 Low、Normal、High。
            Select Case mPriority
                Case "high"
                    .Priority = MailPriority.High
                Case "normal"
                    .Priority = MailPriority.Normal
                Case Else
                    .Priority = MailPriority.Low
            End Select
            '------------------SMTP验证部分--------------------------	
            '检查是否需要验证，1表示验证，0则不验证。
            .Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
            '设定SMTP验证中邮件用户名和密码。
            '此处的用户名和密码都来自表单中输入的内容。
            If mUser = "" Then
                ' A blank or Nothing mUser falls back to the EmailAccount setting; the password
                ' below follows the same rule with EmailPass.
                .Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", mGetConfigure("EmailAccount")) '邮址帐号
            Else
                .Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", mUser) '邮址帐号
            End If
            If mPass = "" Then
                .Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", mGetConfigure("EmailPass"))
            Else
                .Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", mPass)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns through sMail a new message built from the same fields mSendMail uses, without
    ''' choosing a server or sending.
    ''' </summary>
    Public Sub mGetMail(ByRef sMail As MailMessage)
        sMail = New MailMessage
        mCreateEmail(sMail)
    End Sub

    '发送-------------------------------------------------------------------------------------------
    Public Sub mSendMail()

        ' SmtpMail.SmtpServer is shared, so the server chosen here applies to every later send in
        ' the process until changed.
        If mSmtpServer = "" Then
            '此处mailServer的值来自web.config。
            '如果在email-smtp里填写有邮件服务地址，此处就不用写而直接取那个地址。
            SmtpMail.SmtpServer = mGetConfigure("SmtpServer")
        Else
            SmtpMail.SmtpServer = mSmtpServer
        End If

        ' A new message per send keeps attachments and fields from an earlier call out of this
        ' one.
        mailMsg = New MailMessage
        mCreateEmail(mailMsg)

        '下面开始发送。
        Try
            ' Send throws on delivery failure; mErrMsg is never cleared on success, so callers
            ' reset it before reusing the instance.
            SmtpMail.Send(mailMsg)
            mailMsg = Nothing
        Catch exc As Exception
            mailMsg = Nothing
            mErrMsg = exc.Message
            If mGetConfigure("mylog") = "1" Then mGlobals.mLog(exc)
        End Try
    End Sub

End Class
