Imports System.Data.SqlClient
Imports DAL
''' <summary>
''' Shared helpers for reading the database server's clock and for writing an error-log row through
''' the ErrorLog_Entry_Insert procedure. Project_Name is a shared field holding "GAIN".
''' </summary>
Public Class Common
    Public Shared Project_Name = "GAIN"
    Public Shared Function GetServerDate() As DateTime
        Dim ServerDate As DateTime
        ' Reads the time from SQL Server's GetDate(), so the value follows the server clock rather
        ' than the local machine's.
        ServerDate = Convert.ToDateTime(SqlHelper.ExecuteScalar(SqlHelper.GetConnection, CommandType.Text, "Select GetDate() "))
        Return ServerDate
    End Function
    Public Shared Sub WriteError_Log(ByVal _ErrorLog As String, ByVal _Dept_Id As Integer, ByVal _Manager_Id As Integer, ByVal _Form_Name As String, ByVal _Event_Type As String, ByVal _Branch_Id As Integer, ByVal _FY_Id As Integer, ByVal _User_Id As Integer, ByVal _Conn_Name As String, ByVal Error_Type As String, Optional ByVal _Remark As String = "")


        Dim arr As SqlParameter() = New SqlParameter(10) {}

        arr(0) = New SqlParameter("@ErrorLog", _ErrorLog)
        arr(1) = New SqlParameter("@Dept_Id", _Dept_Id)
        arr(2) = New SqlParameter("@Manager_Id", _Manager_Id)
        arr(3) = New SqlParameter("@Form_Name", _Form_Name)
        arr(4) = New SqlParameter("@Event_Type", _Event_Type)
        arr(5) = New SqlParameter("@Branch_Id", _Branch_Id)
        arr(6) = New SqlParameter("@FY_Id", _FY_Id)
        arr(7) = New SqlParameter("@User_Id", _User_Id)
        arr(8) = New SqlParameter("@Error_Type", Error_Type)
        ' The connection name goes to @Conn_String. Binding is by name, so its position after
        ' @Error_Type does not matter. _Remark defaults to "".
        arr(9) = New SqlParameter("@Conn_String", _Conn_Name)
        arr(10) = New SqlParameter("@Remark", _Remark)
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "ErrorLog_Entry_Insert", arr)

    End Sub


End Class
