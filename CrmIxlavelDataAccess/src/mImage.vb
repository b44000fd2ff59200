Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.VisualBasic.ControlChars
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' RndNum builds a random code string, and CreateCheckCodeImage renders whatever string it is given
''' as a PNG written straight to the current HTTP response.
''' </summary>
Public Class ValidateCode
    Public Shared Sub CreateCheckCodeImage(ByVal VNum)
        ' The bitmap is 18 pixels wide per character and 20 high, so a 4-character code gives a 72
        ' by 20 image.
        Dim VCodeLen As Integer = Int(Len(VNum) * 18)
        Dim checkCode As String
        Dim newFont As Font = New Font("Arial", 10, FontStyle.Bold)
        Dim fBrush As SolidBrush = New SolidBrush(Color.Red)
        Dim mBrush As Drawing2D.LinearGradientBrush
        Dim mBitmap As Bitmap
        Dim g As Graphics
        Dim startPoint As New Point(0, 0)
        Dim endPoint As New Point(120, 30)
        '创建画笔
        mBrush = New Drawing2D.LinearGradientBrush(startPoint, endPoint, Color.FromArgb(0, 0, 0, 0), Color.FromArgb(255, 255, 255, 255))
        mBitmap = New Bitmap(VCodeLen, 20)
        g = Graphics.FromImage(mBitmap)
            checkCode = VNum
            g.DrawString(checkCode, newFont, fBrush, New PointF(2, 4))
            ' The gradient is filled after the text, over a 120 by 30 area, so it is painted on
            ' top of the text and cut off at the bitmap's smaller edges.
            g.FillRectangle(mBrush, 0, 0, 120, 30)
            '保存到内存中
            Dim ms As New MemoryStream
            mBitmap.Save(ms, ImageFormat.Png)
            With HttpContext.Current.Response
                .ClearContent()
                .ContentType = "image/png"
                .BinaryWrite(ms.ToArray())
            End With
            g.Dispose()
            mBitmap.Dispose()
            newFont.Dispose()
            fBrush.Dispose()
            mBrush.Dispose()
            ms.Close()

        ' Response.End stops the request here, so nothing else is sent after the image.
        HttpContext.Current.Response.End()
    End Sub

    ''' <summary>
    ''' VcodeNum sets the code length; zero or less gives an empty string because the loop body
    ''' never runs.
    ''' </summary>
    Public Shared Function RndNum(ByVal VcodeNum) As String
        Dim VCode As String
        Dim i As Byte
        Dim VarChar As String = "0,1,2,3,4,5,6,7,8,9,A,B,C,D,E,F,G,H,I,J,K,L,M,N,O,P,Q,R,S,T,U,W,X,Y,Z"
        Dim VarArr() As String = Split(VarChar, ",")
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
        Dim rndByte(0) As Byte
        RndNum = ""
        For i = 1 To VcodeNum
            ' Bytes of 245 or more are drawn again, which leaves 245 values, exactly 7 for each of
            ' the 35 entries, so Mod 35 gives every entry the same chance; for example, byte 37
            ' picks entry 2, which is "2".
            Do
                rng.GetBytes(rndByte)
            Loop While rndByte(0) >= 245
            VCode = VarArr(rndByte(0) Mod 35)
            RndNum = RndNum & VCode
        Next
    End Function
End Class

Public Class mImage
    Private Function createThumbnail(ByVal ImageStream As Stream, ByVal tWidth As Double, ByVal tHeight As Double) As Stream
        ' The upload was read already for its size, so it is read again from its start.
        ImageStream.Position = 0
        Dim mSource As Image = Image.FromStream(ImageStream)
        Dim mOutput As New Bitmap(mSource, CInt(tWidth), CInt(tHeight))
        Dim ms As New MemoryStream
        mOutput.Save(ms, ImageFormat.Jpeg)
        mSource.Dispose()
        mOutput.Dispose()
        ' The caller reads the thumbnail from its start.
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>
    ''' Sends a stored image back as PNG: mFs of "1" reads the small copy, and any other value reads
    ''' the full-size one, both named mId plus ".jpg" in the configured folder.
    ''' </summary>
    Public Shared Sub mShowImage(ByVal mId As String, ByRef errmsg As String, ByVal mFs As String)
        Dim mPath As String
        Dim mBitmap As Bitmap
        Dim ms As New MemoryStream
        If mFs = "1" Then
            mPath = mGlobals.mGetConfigure("SmallImagePath") & mId & ".jpg"
        Else
            mPath = mGlobals.mGetConfigure("ImagePath") & mId & ".jpg"
        End If
        mBitmap = Image.FromFile(mPath)
        mBitmap.Save(ms, ImageFormat.Png)
        mBitmap.Dispose()
        HttpContext.Current.Response.ClearContent()
        HttpContext.Current.Response.ContentType = "image/png"
        HttpContext.Current.Response.BinaryWrite(ms.ToArray())
        HttpContext.Current.Response.End()
        ms.Close()
    End Sub

    ''' <summary>
    ''' Stores an uploaded image twice under mId.jpg: once re-encoded at its own size in ImagePath,
    ''' and once at half width and height in SmallImagePath, so 800 by 600 gives a 400 by 300 small
    ''' copy.
    ''' </summary>
    Public Sub mInputImage(ByRef mStream As Stream, ByVal mId As String, ByRef errmsg As String)
        Dim mImgPath As String
        Dim mHeight As Double
        Dim mThumb As Stream
        Dim mWidth As Double
        Dim mBitmap As New Bitmap(mStream)
        ' Both folders are created before any save, and mCreatePath writes its error text into the
        ' same errmsg that the Catch below may replace.
        mFile.mCreatePath(mGlobals.mGetConfigure("ImagePath"), errmsg)
        mFile.mCreatePath(mGlobals.mGetConfigure("SmallImagePath"), errmsg)
        mImgPath = mGlobals.mGetConfigure("ImagePath") & mId & ".jpg"
        Dim mSmallPath As String = mGlobals.mGetConfigure("SmallImagePath") & mId & ".jpg"
        mWidth = mBitmap.Width
        mHeight = mBitmap.Height
        Try
            mThumb = createThumbnail(mStream, mWidth, mHeight)
            mBitmap.Dispose()
            mBitmap = New Bitmap(mThumb)
            mBitmap.Save(mImgPath)
            ' Halved odd sizes are rounded by CInt, which rounds halves to even, so a width of 101
            ' becomes 50.5 and then 50.
            mThumb = createThumbnail(mStream, mWidth / 2, mHeight / 2)
            mBitmap.Dispose()
            mBitmap = New Bitmap(mThumb)
            mBitmap.Save(mSmallPath)
        Catch ex As Exception
            errmsg = ex.Message.ToString()
        End Try
        mBitmap.Dispose()
    End Sub
End Class
