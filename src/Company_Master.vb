Imports Model
Imports DAL
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class Company_Master

    Public Function Insert(ByVal objPro As Model.Company_Master_Model) As Int64

        ' Declaring SqlDbType.Image makes a byte array bind as binary. When the model has no logo,
        ' DBNull.Value is sent, because SqlClient treats a parameter whose Value is Nothing as not
        ' supplied rather than as NULL.
        Dim objComp_Logo As SqlParameter = New SqlParameter("@Company_Logo", SqlDbType.Image)
        If objPro.Company_Logo Is Nothing Then
            objComp_Logo.Value = DBNull.Value
        Else
            objComp_Logo.Value = objPro.Company_Logo
        End If
        ' There are 33 slots (upper bound 32): field parameters at 0 to 30, the logo at 31, and
        ' @RetVal at 32.
        Dim objparam(32) As SqlParameter

        objparam(0) = New SqlParameter("@Comp_Name", objPro.Comp_Name)
        objparam(1) = New SqlParameter("@Group_Name", objPro.Group_Name)
        objparam(2) = New SqlParameter("@Address1", objPro.Address1)
        objparam(3) = New SqlParameter("@Address2", objPro.Address2)
        objparam(4) = New SqlParameter("@Country_Id", objPro.Country_Id)
        objparam(5) = New SqlParameter("@State_Id", objPro.State_Id)
        objparam(6) = New SqlParameter("@City_Id", objPro.City_Id)
        objparam(7) = New SqlParameter("@Pin_No", objPro.Pin_No)
        objparam(8) = New SqlParameter("@Mobile_No", objPro.Mobile_No)
        objparam(9) = New SqlParameter("@Phone_No", objPro.Phone_No)
        objparam(10) = New SqlParameter("@Email", objPro.Email)
        objparam(11) = New SqlParameter("@Website", objPro.Website)
        objparam(12) = New SqlParameter("@GST_TIN_NO", objPro.GST_TIN_NO)
        objparam(13) = New SqlParameter("@PAN_No", objPro.PAN_No)
        objparam(14) = New SqlParameter("@TAN_No", objPro.TAN_No)
        objparam(15) = New SqlParameter("@IECCODE", objPro.IECCODE)
        objparam(16) = New SqlParameter("@SWIFTCODE", objPro.SWIFTCODE)
        objparam(17) = New SqlParameter("@Active", objPro.Active)
        objparam(18) = New SqlParameter("@AddharNo", objPro.AddharNo)
        objparam(19) = New SqlParameter("@Acc_BankName", objPro.Acc_BankName)
        objparam(20) = New SqlParameter("@Acc_Bank_Branch", objPro.Acc_Bank_Branch)
        objparam(21) = New SqlParameter("@Acc_ACNo", objPro.Acc_ACNo)
        objparam(22) = New SqlParameter("@Acc_IFSC", objPro.Acc_IFSC)
        objparam(23) = New SqlParameter("@EwayId", objPro.EwayId)
        objparam(24) = New SqlParameter("@EwayPass", objPro.EwayPass)
        objparam(25) = New SqlParameter("@GstrId", objPro.GstrId)
        objparam(26) = New SqlParameter("@GstrPass", objPro.GstrPass)
        objparam(27) = New SqlParameter("@BusinessType", objPro.BusinessType)
        objparam(28) = New SqlParameter("@Comp_Code", objPro.Comp_Code)
        objparam(29) = New SqlParameter("@GSTActive", objPro.GSTActive)
        objparam(30) = New SqlParameter("@GSTDATE", objPro.GSTDATE)
        objparam(31) = objComp_Logo

        '-- comman parameters
        objparam(32) = New SqlParameter("@RetVal", 0)
        ' @RetVal is read back by index 32 after the call. Any new parameter must be placed before
        ' this slot, and this index must move with it.
        objparam(32).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Company_Master_Insert", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(32).Value)
        Return ReturnValue
    End Function

    Public Function Update(ByVal objPro As Model.Company_Master_Model) As Int64

        Dim objComp_Logo As SqlParameter = New SqlParameter("@Company_Logo", SqlDbType.Image)
        If objPro.Company_Logo Is Nothing Then
            objComp_Logo.Value = DBNull.Value
        Else
            objComp_Logo.Value = objPro.Company_Logo
        End If
        Dim objparam(33) As SqlParameter
        objparam(0) = New SqlParameter("@Comp_Id", objPro.Comp_Id)
        objparam(1) = New SqlParameter("@Comp_Name", objPro.Comp_Name)
        objparam(2) = New SqlParameter("@Group_Name", objPro.Group_Name)
        objparam(3) = New SqlParameter("@Address1", objPro.Address1)
        objparam(4) = New SqlParameter("@Address2", objPro.Address2)
        objparam(5) = New SqlParameter("@Country_Id", objPro.Country_Id)
        objparam(6) = New SqlParameter("@State_Id", objPro.State_Id)
        objparam(7) = New SqlParameter("@City_Id", objPro.City_Id)
        objparam(8) = New SqlParameter("@Pin_No", objPro.Pin_No)
        objparam(9) = New SqlParameter("@Mobile_No", objPro.Mobile_No)
        objparam(10) = New SqlParameter("@Phone_No", objPro.Phone_No)
        objparam(11) = New SqlParameter("@Email", objPro.Email)
        objparam(12) = New SqlParameter("@Website", objPro.Website)
        objparam(13) = New SqlParameter("@GST_TIN_NO", objPro.GST_TIN_NO)
        objparam(14) = New SqlParameter("@PAN_No", objPro.PAN_No)
        objparam(15) = New SqlParameter("@TAN_No", objPro.TAN_No)
        objparam(16) = New SqlParameter("@IECCODE", objPro.IECCODE)
        objparam(17) = New SqlParameter("@SWIFTCODE", objPro.SWIFTCODE)
        objparam(18) = New SqlParameter("@Active", objPro.Active)
        objparam(19) = New SqlParameter("@AddharNo", objPro.AddharNo)
        objparam(20) = New SqlParameter("@Acc_BankName", objPro.Acc_BankName)
        objparam(21) = New SqlParameter("@Acc_Bank_Branch", objPro.Acc_Bank_Branch)
        objparam(22) = New SqlParameter("@Acc_ACNo", objPro.Acc_ACNo)
        objparam(23) = New SqlParameter("@Acc_IFSC", objPro.Acc_IFSC)
        objparam(24) = New SqlParameter("@EwayId", objPro.EwayId)
        objparam(25) = New SqlParameter("@EwayPass", objPro.EwayPass)
        objparam(26) = New SqlParameter("@GstrId", objPro.GstrId)
        objparam(27) = New SqlParameter("@GstrPass", objPro.GstrPass)
        objparam(28) = New SqlParameter("@BusinessType", objPro.BusinessType)
        objparam(29) = New SqlParameter("@Comp_Code", objPro.Comp_Code)
        objparam(30) = New SqlParameter("@GSTActive", objPro.GSTActive)
        objparam(31) = New SqlParameter("@GSTDATE", objPro.GSTDATE)
        objparam(32) = objComp_Logo
        '-- comman parameters
        objparam(33) = New SqlParameter("@RetVal", 0)
        objparam(33).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Company_Master_Update", objparam)
        ' The index here is 33, one more than in Insert, because of the leading @Comp_Id.
        Dim ReturnValue = Convert.ToInt64(objparam(33).Value)
        Return ReturnValue
    End Function


    Public Shared Function Delete(ByVal _Comp_id As Integer) As Integer
        Dim objparam(1) As SqlParameter
        objparam(0) = New SqlParameter("@Comp_id", _Comp_id)
        '-- comman parameters
        objparam(1) = New SqlParameter("@RetVal", 0)
        objparam(1).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Company_Master_Delete", objparam)
        Return Convert.ToInt32(objparam(1).Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim dt As DataTable
        Dim objparam(2) As SqlParameter
        objparam(0) = New SqlParameter("@SearchParam", SearchParam)
        objparam(1) = New SqlParameter("@USERID", CommonDAL.Get_gLogId())
        objparam(2) = New SqlParameter("@VERCHK", 1)
        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "Company_Master_GetData", objparam).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Runs Getimpdblist with no parameters and returns its first result set.
    ''' </summary>
    Public Shared Function Getimpdblist(ByVal SearchParam As String) As DataTable
        Dim dt As DataTable

        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "Getimpdblist").Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Runs GetUndoimpdblist with no parameters and returns its first result set.
    ''' </summary>
    Public Shared Function GetUndoimpdblist(ByVal SearchParam As String) As DataTable
        Dim dt As DataTable

        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "GetUndoimpdblist").Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Runs GetBACKUPDBNAMElist with no parameters and returns its first result set.
    ''' </summary>
    Public Shared Function GetBACKUPDBNAMElist(ByVal SearchParam As String) As DataTable
        Dim dt As DataTable

        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "GetBACKUPDBNAMElist").Tables(0)
        Return dt
    End Function
    Public Function ByDefaultEntry() As Int64

        Dim objparam(0) As SqlParameter

        '-- comman parameters
        objparam(0) = New SqlParameter("@RetVal", 0)
        objparam(0).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "ByDefault_Entry", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(0).Value)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Detaches the IMPGAIN database from the SQL Server instance by running the sys.sp_detach_db
    ''' system procedure on its own connection. Returns 1 on success; on any failure it shows a
    ''' message box and returns 0.
    ''' </summary>
    Public Shared Function DetachImpGain() As Int64
        ' New SqlConnection takes a connection string, so SqlHelper.GetConnection supplies that
        ' string here rather than an open connection.
        Dim con As New SqlConnection(SqlHelper.GetConnection)
        Try
            con.Open()

            ' The statement is sent as plain text with the database name written inline, so no
            ' parameters are bound. The Parameters.Clear call that follows runs on an empty
            ' collection.
            Dim sqlcmd As SqlCommand = New SqlCommand("sys.sp_detach_db 'IMPGAIN'", con)
            sqlcmd.CommandType = CommandType.Text
            sqlcmd.ExecuteNonQuery()
            sqlcmd.Parameters.Clear()

            con.Close()
        Catch ex As Exception
            ' The connection is closed on both paths, so a failed detach does not leave it open.
            ' sp_detach_db fails while another session is using the database, and that case lands
            ' here.
            con.Close()
            MessageBox.Show("Error In Detach Database")
            Return 0
        End Try

        Return 1
    End Function
    ''' <summary>
    ''' Runs SP_ShrinkLogFiles. Any exception is caught and discarded, and because the function
    ''' never assigns a result, it returns 0 in every case.
    ''' </summary>
    Public Shared Function ShrinkDb() As Int64
        Try
            Dim ReturnValue = SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "SP_ShrinkLogFiles")

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Runs IMPORT_DATABASE for the named database, then calls DetachImpGain on every outcome:
    ''' success, no rows affected, or an exception. Only IMPDBNAME is passed to the procedure.
    ''' </summary>
    Public Shared Function IMPORTDATABASE(ByVal ConString As String, ByVal OldDbname As String, ByVal dsnm As String, ByVal IMPDBNAME As String) As Int64
        Try
            Dim objparam(1) As SqlParameter
            objparam(0) = New SqlParameter("@RetVal", 0)
            objparam(1) = New SqlParameter("@IMPDBNAME", IMPDBNAME)
            objparam(0).Direction = ParameterDirection.InputOutput

            ' Success is judged by the rows-affected count that ExecuteNonQuery returns, not by
            ' @RetVal. For example, a procedure that reports 0 affected rows takes the error
            ' branch even if it finished its work.
            Dim ReturnValue = SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "IMPORT_DATABASE", objparam)

            If ReturnValue > 0 Then
                ' Detaching after a successful import releases IMPGAIN each time. DetachImpGain's
                ' own 1 or 0 is not checked, so a failed detach shows its message while this
                ' method still returns 1.
                DetachImpGain()
            Else
                DetachImpGain()
                MessageBox.Show("Error in import Data.")
                Return 0
            End If
        Catch ex As Exception
            ' An exception during the import still detaches IMPGAIN before the error message is
            ' shown and 0 is returned.
            DetachImpGain()
            MessageBox.Show("Error in import Data.")
            Return 0
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Same shape as IMPORTDATABASE without the detach step. It returns 1 when UNDO_IMPORT_DATABASE
    ''' reports more than zero affected rows; otherwise it shows "Error in Undo Data." and returns
    ''' 0, and exceptions take the same path.
    ''' </summary>
    Public Shared Function UNDO_IMPORT_DATABASE(ByVal IMPDBNAME As String) As Int64
        Try
            Dim objparam(1) As SqlParameter
            objparam(0) = New SqlParameter("@RetVal", 0)
            objparam(1) = New SqlParameter("@IMPDBNAME", IMPDBNAME)
            objparam(0).Direction = ParameterDirection.InputOutput

            Dim ReturnValue = SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "UNDO_IMPORT_DATABASE", objparam)

            ' The empty branch means a positive count simply falls through to Return 1.
            If ReturnValue > 0 Then

            Else
                MessageBox.Show("Error in Undo Data.")
                Return 0
            End If
        Catch ex As Exception

            MessageBox.Show("Error in Undo Data.")
            Return 0
        End Try
        Return 1
    End Function


    Public Function ByDefaultTDSLEDGER() As Int64
        Dim objparam(0) As SqlParameter

        '-- comman parameters
        objparam(0) = New SqlParameter("@RetVal", 0)
        objparam(0).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "ByDefaultTDSLEDGER", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(0).Value)
        Return ReturnValue
    End Function

    Public Function CheckCompany() As Int64
        Dim objparam(0) As SqlParameter

        '-- comman parameters
        objparam(0) = New SqlParameter("@RetVal", 0)
        objparam(0).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "CheckCompany", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(0).Value)
        Return ReturnValue
    End Function

    Public Function CheckDefaultEntry() As Int64
        Dim objparam(0) As SqlParameter

        '-- comman parameters
        objparam(0) = New SqlParameter("@RetVal", 0)
        objparam(0).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "CheckDefaultEntry", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(0).Value)
        Return ReturnValue
    End Function
End Class
