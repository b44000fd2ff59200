Namespace webref1
    ''' <summary>
    ''' Client of the CRM service, crm_service.asmx, as the web reference to it gives: its calls
    ''' go as SOAP to Url.
    ''' </summary>
    <WebServiceBinding(Name:="Crm_ServiceSoap", [Namespace]:="http://tempuri.org/")>
    Public Class Crm_Service
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Each call sends its arguments to Url as a SOAP request through
        ''' SoapHttpClientProtocol.Invoke. It returns the first element of the answer, converted to
        ''' the declared type without a cast, which needs Option Strict Off.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/mGetiperver")>
        Public Function mGetiperver(ByVal orgName As String) As String
            Return Invoke("mGetiperver", New Object() {orgName})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/login")>
        Public Function login(ByVal orgName As String, ByVal userName As String, ByVal password As String) As LoginResult
            Return Invoke("login", New Object() {orgName, userName, password})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/describeGlobal")>
        Public Function describeGlobal() As DescribeGlobalResult
            Return Invoke("describeGlobal", New Object() {})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/describeSObject")>
        Public Function describeSObject(ByVal sObjectType As String) As DescribeSObjectResult
            Return Invoke("describeSObject", New Object() {sObjectType})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/query")>
        Public Function query(ByVal queryString As String) As DataSet
            ' Returns the answer as a DataSet; FrmInput reloads its data through this call.
            Return Invoke("query", New Object() {queryString})(0)
        End Function

        ''' <summary>
        ''' update and create each return an array of SaveResult, which FrmInput reports record by
        ''' record.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/update")>
        Public Function update(ByVal sObjects() As sObject) As SaveResult()
            Return Invoke("update", New Object() {sObjects})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/create")>
        Public Function create(ByVal sObjects() As sObject) As SaveResult()
            Return Invoke("create", New Object() {sObjects})(0)
        End Function
    End Class

    ''' <summary>
    ''' The classes below are the message shapes, exchanged as their public fields.
    ''' </summary>
    Public Class LoginResult
        Public userID As String
    End Class

    Public Class DescribeGlobalResult
        Public types() As String
    End Class

    Public Class DescribeSObjectResult
        Public name As String
        Public label As String
        Public fields() As Field
    End Class

    Public Class Field
        Public nameField As String
        Public label As String
        Public type As String
        Public selectable As Boolean
    End Class

    ''' <summary>
    ''' A record to save, with its ID, its object type name, and pairs of field names and values.
    ''' </summary>
    Public Class sObject
        Public ID As String
        Public ObjectName As String
        Public fields() As sobjectField
    End Class

    Public Class sobjectField
        Public fieldname As String
        Public fieldvalue As String
    End Class

    ''' <summary>
    ''' Outcome of one save; FrmInput checks errors for Nothing before listing it.
    ''' </summary>
    Public Class SaveResult
        Public ID As String
        Public success As Boolean
        Public errors() As Errors
    End Class

    Public Class Errors
        Public StatusCode As String
        Public message As String
    End Class
End Namespace
