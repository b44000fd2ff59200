' Shared state for a web-service client: a lazily built service proxy, its cookie container, login
' and schema results, and search-operator tables. Call mGetWs before using ws; it resolves
' mServerName and points the proxy at that address, while mCheckOnline tests only that the same
' name resolves.
Option Strict Off
Option Explicit On 
Module GlobalFunction
    Public Class mListValue
        Implements ICloneable
        Private mName As String
        Private mValue As String
        Public Sub New(ByVal Name As String, ByVal Value As String)
            mName = Name
            mValue = Value
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Name = mName
            End Get
        End Property
        Public ReadOnly Property Value() As String
            Get
                Value = mValue
            End Get
        End Property
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Clone = New mListValue(mName, mValue)
        End Function
    End Class
    Public ds As DataSet

    Public CurUserInfo As webref1.LoginResult
    Public Cookies As System.Net.CookieContainer
    Public webServiceUrl As System.Uri

    Public ws As webref1.Crm_Service
    ''' <summary>
    ''' Falls back to the fixed host name when the configured lookup returns Nothing.
    ''' </summary>
    Public mServerName As String = If(Crm_Ixlavel.DataAccess.mGlobals.mGetConfigure("ServerName"), "cn1.service.example")
    ''' <summary>
    ''' Any exception from the DNS lookup returns False; the service itself is never contacted.
    ''' </summary>
    Function mCheckOnline() As Boolean
        Try
            System.Net.Dns.GetHostByName(mServerName)
        Catch e As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub mGetWs()
        ' The proxy is built once; later calls keep the existing URL and cookies.
        If ws Is Nothing Then
            ws = New webref1.Crm_Service
            Dim myhost As System.Net.IPHostEntry = System.Net.Dns.GetHostByName(mServerName)
            Dim myip As String
            If Not myhost Is Nothing Then
                ' Only the first resolved address is used, so the URL carries an IP, not the host
                ' name.
                myip = myhost.AddressList(0).ToString()
            End If
            ws.Url = "http://" & myip & "/crm_server/crm_service.asmx"
            If Cookies Is Nothing Then
                Cookies = New System.Net.CookieContainer()
            End If
            ws.CookieContainer = Cookies
        End If
    End Sub
    Public mRet As String
    Public mFields() As webref1.Field
    ''' <summary>
    ''' Both arrays have nine entries, so one index fits either.
    ''' </summary>
    Public mOp() As String = {"等于", "不等于", "起始字符", "包含", "不包含", "小于", "大于", "小于或等于", "大于等于"}
    Public mOpE() As String = {"Tj_e", "Tj_n", "Tj_s", "Tj_c", "Tj_k", "Tj_l", "Tj_g", "Tj_m", "Tj_h"}
    Public tab As webref1.DescribeSObjectResult
    Public globaltab() As webref1.DescribeSObjectResult
    Public mCurTab As String
    Public mUpdateStr As String
    Public mSelectStr As String
    Public mnewobject() As webref1.sObject
    Public mupdateobject() As webref1.sObject
End Module
