' Stand-in for the CRM web service (crm_service.asmx) that the add-in calls, which can't be
' had: the same SOAP contract as the add-in's webref1 proxy, doing the work against a SQLite
' database that is made afresh from crm.sql when the service starts.

<WebService([Namespace]:="http://tempuri.org/")>
Public Class Crm_Service
    Inherits WebService

    Private Shared ReadOnly ConnStr As String = CreateDatabase()

    Private Shared Function CreateDatabase() As String
        Dim file As String = IO.Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "crm.db")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.Delete(file)
        Dim conn As String = "Data Source=" & file
        Using db As New SqliteConnection(conn)
            db.Open()
            Using cmd As New SqliteCommand(IO.File.ReadAllText(IO.Path.Combine(HttpRuntime.AppDomainAppPath, "crm.sql")), db)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return conn
    End Function

    ' Runs sql with the values as @p0, @p1, ... and gives the first column of each row.
    Private Shared Function Column(ByVal sql As String, ByVal ParamArray values() As Object) As ArrayList
        Dim list As New ArrayList
        Using db As New SqliteConnection(ConnStr), cmd As SqliteCommand = Command(db, sql, values)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    list.Add(r.GetValue(0))
                End While
            End Using
        End Using
        Return list
    End Function

    Private Shared Function Command(ByVal db As SqliteConnection, ByVal sql As String, ByVal values() As Object) As SqliteCommand
        If db.State <> ConnectionState.Open Then db.Open()
        Dim cmd As New SqliteCommand(sql, db)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    <WebMethod()>
    Public Function mGetiperver(ByVal orgName As String) As String
        Dim found As ArrayList = Column("SELECT server FROM orgs WHERE name = @p0", orgName)
        Return If(found.Count = 0, "", found(0))
    End Function

    ' An empty userID tells of a wrong organisation, user or password.
    <WebMethod()>
    Public Function login(ByVal orgName As String, ByVal userName As String, ByVal password As String) As LoginResult
        Dim found As ArrayList = Column("SELECT id FROM users WHERE org = @p0 AND name = @p1 AND password = @p2", orgName, userName, password)
        Return New LoginResult With {.userID = If(found.Count = 0, "", found(0).ToString())}
    End Function

    <WebMethod()>
    Public Function describeGlobal() As DescribeGlobalResult
        Return New DescribeGlobalResult With {.types = Column("SELECT name FROM objects ORDER BY pos").ToArray(GetType(String))}
    End Function

    <WebMethod()>
    Public Function describeSObject(ByVal sObjectType As String) As DescribeSObjectResult
        Dim label As ArrayList = Column("SELECT label FROM objects WHERE name = @p0", sObjectType)
        If label.Count = 0 Then Return Nothing
        Dim result As New DescribeSObjectResult With {.name = sObjectType, .label = label(0)}
        Dim fields As New ArrayList
        Using db As New SqliteConnection(ConnStr), cmd As SqliteCommand = Command(db, "SELECT name, label, type, selectable FROM fields WHERE object = @p0 ORDER BY pos", New Object() {sObjectType})
            Using r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    fields.Add(New Field With {.nameField = r.GetString(0), .label = r.GetString(1), .type = r.GetString(2), .selectable = r.GetInt64(3) <> 0})
                End While
            End Using
        End Using
        result.fields = fields.ToArray(GetType(Field))
        Return result
    End Function

    ' The rows of the given SQL, in a table named result.
    <WebMethod()>
    Public Function query(ByVal queryString As String) As DataSet
        Dim ds As New DataSet
        Using db As New SqliteConnection(ConnStr), da As New SqliteDataAdapter(queryString, db)
            da.Fill(ds, "result")
        End Using
        Return ds
    End Function

    <WebMethod()>
    Public Function update(ByVal sObjects() As sObject) As SaveResult()
        Return Save(sObjects, False)
    End Function

    <WebMethod()>
    Public Function create(ByVal sObjects() As sObject) As SaveResult()
        Return Save(sObjects, True)
    End Function

    ' One result an object; empty field slots are skipped, an empty value is stored as NULL.
    Private Function Save(ByVal sObjects() As sObject, ByVal isNew As Boolean) As SaveResult()
        Dim results As New ArrayList
        For Each obj As sObject In sObjects
            Dim result As New SaveResult With {.ID = obj.ID, .success = False}
            Dim problem As String = Nothing
            Dim types As New Hashtable
            For Each row As Object In Column("SELECT name || '|' || type FROM fields WHERE object = @p0 AND name <> 'id'", obj.ObjectName)
                types(CStr(row).Split("|"c)(0).ToLower()) = CStr(row).Split("|"c)(1)
            Next
            If types.Count = 0 Then problem = "INVALID_TYPE|未知对象: " & obj.ObjectName
            Dim names As New List(Of String), values As New ArrayList
            For Each f As sobjectField In If(obj.fields, New sobjectField() {})
                If f Is Nothing OrElse problem IsNot Nothing Then Continue For
                Dim value As String = If(f.fieldvalue, "").Trim()
                If Not types.ContainsKey(If(f.fieldname, "").ToLower()) Then
                    problem = "INVALID_FIELD|未知字段: " & f.fieldname
                ElseIf types(f.fieldname.ToLower()) <> "文本" AndAlso value <> "" AndAlso Not IsNumeric(value) Then
                    problem = "INVALID_FIELD_VALUE|不是数字: " & f.fieldname & "=" & value
                Else
                    names.Add(f.fieldname.ToLower())
                    values.Add(If(value = "", DBNull.Value, CObj(value)))
                End If
            Next
            If problem Is Nothing Then problem = Write(obj, names, values, isNew, result)
            If problem Is Nothing Then
                result.success = True
            Else
                result.errors = New Errors() {New Errors With {.StatusCode = problem.Split("|"c)(0), .message = problem.Split("|"c)(1)}}
            End If
            results.Add(result)
        Next
        Return results.ToArray(GetType(SaveResult))
    End Function

    ' The field names are checked against the object's fields before they reach the SQL.
    Private Function Write(ByVal obj As sObject, ByVal names As List(Of String), ByVal values As ArrayList, ByVal isNew As Boolean, ByVal result As SaveResult) As String
        Dim marks As New List(Of String)
        For i As Integer = 0 To names.Count - 1
            marks.Add(If(isNew, "@p" & i, names(i) & " = @p" & i))
        Next
        Using db As New SqliteConnection(ConnStr)
            If isNew Then
                Dim sql As String = If(names.Count = 0, "INSERT INTO " & obj.ObjectName & " DEFAULT VALUES",
                    "INSERT INTO " & obj.ObjectName & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", marks) & ")")
                Command(db, sql, values.ToArray()).ExecuteNonQuery()
                result.ID = Command(db, "SELECT last_insert_rowid()", New Object() {}).ExecuteScalar().ToString()
                Return Nothing
            End If
            values.Add(obj.ID)
            Dim found As Object = Command(db, "SELECT COUNT(*) FROM " & obj.ObjectName & " WHERE id = @p" & names.Count, values.ToArray()).ExecuteScalar()
            If CInt(found) = 0 Then Return "INVALID_ID|未知记录: " & obj.ID
            If names.Count > 0 Then Command(db, "UPDATE " & obj.ObjectName & " SET " & String.Join(", ", marks) & " WHERE id = @p" & names.Count, values.ToArray()).ExecuteNonQuery()
        End Using
        Return Nothing
    End Function
End Class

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

Public Class sObject
    Public ID As String
    Public ObjectName As String
    Public fields() As sobjectField
End Class

Public Class sobjectField
    Public fieldname As String
    Public fieldvalue As String
End Class

Public Class SaveResult
    Public ID As String
    Public success As Boolean
    Public errors() As Errors
End Class

Public Class Errors
    Public StatusCode As String
    Public message As String
End Class
