' Web-form helpers: mSetSelect picks a dropdown item by value, and mGetBM gets a code from the
' Crm_Get_FieldBm procedure through an mExeSQL session.
Imports Crm_Ixlavel.DataAccess.mGlobals
Imports System.Data.SqlClient

''' <summary>
''' 定义常用方法，如数据库操作等
''' </summary>
''' <remarks></remarks>
Public Class CommonClass
    Public Shared Sub mSetSelect(ByRef mCom As System.Web.UI.WebControls.DropDownList, ByVal mValue As String)
        Dim Count As Integer = mCom.Items.Count - 1
        For i As Integer = 0 To Count
            ' The first item whose Value matches is selected; with no match the selection stays as
            ' it was.
            If mCom.Items(i).Value = mValue Then
                mCom.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    Public Shared Function mGetBM(ByVal mOrgID As String, ByVal tablename As String, ByVal fieldname As String) As String
        Dim mvalue As String
        Dim errmsg As String
        Dim ctl As New mExeSQL
        ctl.mSqlini()
        ' Single quotes are doubled so each argument stays inside its literal.
        Dim sqlstr As String = "Crm_Get_FieldBm '" & Replace(mOrgID, "'", "''") & "'"
        sqlstr = sqlstr & ",'" & Replace(tablename, "'", "''") & "','" & Replace(fieldname, "'", "''") & "'"
        ctl.mSqlStr = sqlstr
        ' mvalue starts as Nothing, which is not "-99", so mSqlExe runs the scalar path.
        ctl.mSqlExe(errmsg, mvalue)
        ' A result of "42" becomes "000042".
        mvalue = mvalue.PadLeft(6, "0")
        ctl.mSqlClose()
        Return mvalue
    End Function
End Class
