Imports System.Data
Imports System.Data.SqlClient
Imports DAL
Imports Model
Public Class Acc_Ledger_Master
    Public Function Insert(ByVal objPro As Model.Acc_Ledger_Master_Model) As Int64
        ' @RetVal is InputOutput, so the procedure can overwrite the 0 it starts with. Its Value
        ' is read back after execution as the returned id.
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        ' VB array bounds are inclusive: New SqlParameter(50) gives 51 slots, indexes 0 to 50, all
        ' filled here with @RetVal last. Adding a parameter needs this bound raised, or the
        ' assignment at the new index throws IndexOutOfRangeException.
        Dim arr As SqlParameter() = New SqlParameter(50) {}

        arr(0) = New SqlParameter("@Account_Name", objPro.Account_Name)
        arr(1) = New SqlParameter("@Group_Id", objPro.Group_Id)
        arr(2) = New SqlParameter("@LedgerGroup_Id", objPro.LedgerGroup_Id)
        arr(3) = New SqlParameter("@Account_Code", objPro.Account_Code)
        arr(4) = New SqlParameter("@Contact_Person", objPro.Contact_Person)
        arr(5) = New SqlParameter("@Address1", objPro.Address1)
        arr(6) = New SqlParameter("@Address2", objPro.Address2)
        arr(7) = New SqlParameter("@Broker", objPro.Broker)
        arr(8) = New SqlParameter("@Area_Id", objPro.Area_Id)
        arr(9) = New SqlParameter("@Country_Id", objPro.Country_Id)
        arr(10) = New SqlParameter("@State_Id", objPro.State_Id)
        arr(11) = New SqlParameter("@City_Id", objPro.City_Id)
        arr(12) = New SqlParameter("@Pin_No", objPro.Pin_No)
        arr(13) = New SqlParameter("@Mobile_No", objPro.Mobile_No)
        arr(14) = New SqlParameter("@Phone_No", objPro.Phone_No)
        arr(15) = New SqlParameter("@Email", objPro.Email)
        arr(16) = New SqlParameter("@Website", objPro.Website)
        arr(17) = New SqlParameter("@GST_TIN_NO", objPro.GST_TIN_NO)
        arr(18) = New SqlParameter("@PAN_No", objPro.PAN_No)
        arr(19) = New SqlParameter("@TDS_No", objPro.TDS_No)
        arr(20) = New SqlParameter("@TDS", objPro.TDS)
        arr(21) = New SqlParameter("@GST", objPro.GST)
        ' The model's TDSLEDGER value reaches the procedure as @TDSACCNO. For stored procedures
        ' SqlClient binds by parameter name, not array position, so this list's order differs from
        ' Update's without effect.
        arr(22) = New SqlParameter("@TDSACCNO", objPro.TDSLEDGER)
        arr(23) = New SqlParameter("@Op_Balance", objPro.Op_Balance)
        arr(24) = New SqlParameter("@DrCr", objPro.DrCr)
        arr(25) = New SqlParameter("@OpBalDate", objPro.OpBalDate)
        ' Company and year come from CommonDAL, not from objPro, so a model's own values cannot
        ' redirect the row to another company or year.
        arr(26) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        arr(27) = New SqlParameter("@Active", objPro.Active)
        arr(28) = New SqlParameter("@AddharNo", objPro.AddharNo)
        arr(29) = New SqlParameter("@Distance", objPro.Distance)
        arr(30) = New SqlParameter("@InState", objPro.InState)
        arr(31) = New SqlParameter("@TaxInvoiceType", objPro.TaxInvoiceType)
        arr(32) = New SqlParameter("@Acc_BankName", objPro.Acc_BankName)
        arr(33) = New SqlParameter("@Acc_Bank_Branch", objPro.Acc_Bank_Branch)
        arr(34) = New SqlParameter("@Acc_ACNo", objPro.Acc_ACNo)
        arr(35) = New SqlParameter("@Acc_IFSC", objPro.Acc_IFSC)
        arr(36) = New SqlParameter("@Acc_SWIFT", objPro.Acc_SWIFT)
        arr(37) = New SqlParameter("@Book_Type", objPro.Book_Type)
        arr(38) = New SqlParameter("@AccLockDate", objPro.AccLockDate)
        arr(39) = New SqlParameter("@CreditDays", objPro.CreditDays)
        arr(40) = New SqlParameter("@CreditLimit", objPro.CreditLimit)
        arr(41) = New SqlParameter("@Account_Type", objPro.Account_Type)
        arr(42) = New SqlParameter("@GstCheck", objPro.GstCheck)
        arr(43) = New SqlParameter("@TRNSACCODE", objPro.TRNSACCODE)
        arr(44) = New SqlParameter("@ADDLESS", objPro.ADDLESS)
        arr(45) = New SqlParameter("@PNLRATIO", objPro.PNLRATIO)
        arr(46) = New SqlParameter("@TCS", objPro.TCS)
        arr(47) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        arr(48) = New SqlParameter("@InAllFirm", objPro.InAllFirm)
        ' _Dt_Detail is passed as whatever object the model holds, and SqlParameter infers its
        ' database type from that value.
        arr(49) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        arr(50) = _RetVal
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Ledger_Master_Insert", arr)
        ' If the procedure leaves @RetVal as DBNull, Convert.ToInt64 throws InvalidCastException
        ' instead of returning a number.
        Dim _Account_id As Int64 = Convert.ToInt64(_RetVal.Value)
        Return _Account_id
    End Function

    Public Function MultyLedgerInsert(ByVal objPro As Model.Acc_Ledger_Master_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        ' Bound 4 gives five slots: account type, company, year, detail and @RetVal. Only these
        ' fields of objPro are used; the ledger rows are expected in _Dt_Detail.
        Dim arr As SqlParameter() = New SqlParameter(4) {}
        arr(0) = New SqlParameter("@Account_Type", objPro.Account_Type)
        arr(1) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        arr(3) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        arr(4) = _RetVal
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Ledger_Master_Multy_Insert", arr)
        Dim _Account_id As Int64 = Convert.ToInt64(_RetVal.Value)
        Return _Account_id
    End Function

    Public Function Update(ByVal objPro As Model.Acc_Ledger_Master_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        ' Bound 52 gives 53 slots. Update sends the same fields as Insert plus @Account_id first
        ' and @UpdtOld, which only this method passes.
        Dim arr As SqlParameter() = New SqlParameter(52) {}

        arr(0) = New SqlParameter("@Account_id", objPro.Account_id)
        arr(1) = New SqlParameter("@Account_Name", objPro.Account_Name)
        arr(2) = New SqlParameter("@Group_Id", objPro.Group_Id)
        arr(3) = New SqlParameter("@LedgerGroup_Id", objPro.LedgerGroup_Id)
        arr(4) = New SqlParameter("@Account_Code", objPro.Account_Code)
        arr(5) = New SqlParameter("@Contact_Person", objPro.Contact_Person)
        arr(6) = New SqlParameter("@Address1", objPro.Address1)
        arr(7) = New SqlParameter("@Address2", objPro.Address2)
        arr(8) = New SqlParameter("@Broker", objPro.Broker)
        arr(9) = New SqlParameter("@Area_Id", objPro.Area_Id)
        arr(10) = New SqlParameter("@Country_Id", objPro.Country_Id)
        arr(11) = New SqlParameter("@State_Id", objPro.State_Id)
        arr(12) = New SqlParameter("@City_Id", objPro.City_Id)
        arr(13) = New SqlParameter("@Pin_No", objPro.Pin_No)
        arr(14) = New SqlParameter("@Mobile_No", objPro.Mobile_No)
        arr(15) = New SqlParameter("@Phone_No", objPro.Phone_No)
        arr(16) = New SqlParameter("@Email", objPro.Email)
        arr(17) = New SqlParameter("@Website", objPro.Website)
        arr(18) = New SqlParameter("@GST_TIN_NO", objPro.GST_TIN_NO)
        arr(19) = New SqlParameter("@PAN_No", objPro.PAN_No)
        arr(20) = New SqlParameter("@TDS_No", objPro.TDS_No)
        arr(21) = New SqlParameter("@GST", objPro.GST)
        arr(22) = New SqlParameter("@TDS", objPro.TDS)
        arr(23) = New SqlParameter("@TDSACCNO", objPro.TDSLEDGER)
        arr(24) = New SqlParameter("@Op_Balance", objPro.Op_Balance)
        arr(25) = New SqlParameter("@DrCr", objPro.DrCr)
        arr(26) = New SqlParameter("@OpBalDate", objPro.OpBalDate)
        arr(27) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        arr(28) = New SqlParameter("@Active", objPro.Active)
        arr(29) = New SqlParameter("@InAllFirm", objPro.InAllFirm)
        arr(30) = New SqlParameter("@AddharNo", objPro.AddharNo)
        arr(31) = New SqlParameter("@Distance", objPro.Distance)
        arr(32) = New SqlParameter("@InState", objPro.InState)
        arr(33) = New SqlParameter("@TaxInvoiceType", objPro.TaxInvoiceType)
        arr(34) = New SqlParameter("@Acc_BankName", objPro.Acc_BankName)
        arr(35) = New SqlParameter("@Acc_Bank_Branch", objPro.Acc_Bank_Branch)
        arr(36) = New SqlParameter("@Acc_ACNo", objPro.Acc_ACNo)
        arr(37) = New SqlParameter("@Acc_IFSC", objPro.Acc_IFSC)
        arr(38) = New SqlParameter("@Acc_SWIFT", objPro.Acc_SWIFT)
        arr(39) = New SqlParameter("@Book_Type", objPro.Book_Type)
        arr(40) = New SqlParameter("@AccLockDate", objPro.AccLockDate)
        arr(41) = New SqlParameter("@CreditDays", objPro.CreditDays)
        arr(42) = New SqlParameter("@CreditLimit", objPro.CreditLimit)
        arr(43) = New SqlParameter("@Account_Type", objPro.Account_Type)
        arr(44) = New SqlParameter("@GstCheck", objPro.GstCheck)
        arr(45) = New SqlParameter("@TRNSACCODE", objPro.TRNSACCODE)
        arr(46) = New SqlParameter("@ADDLESS", objPro.ADDLESS)
        arr(47) = New SqlParameter("@PNLRATIO", objPro.PNLRATIO)
        arr(48) = New SqlParameter("@TCS", objPro.TCS)
        ' UpdtOld is forwarded unchanged; what it controls is decided inside
        ' Acc_Ledger_Master_Update.
        arr(49) = New SqlParameter("@UpdtOld", objPro.UpdtOld)
        arr(50) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        arr(51) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        arr(52) = _RetVal


        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Ledger_Master_Update", arr)
        Dim _Account_id As Int64 = Convert.ToInt64(_RetVal.Value)
        Return _Account_id
    End Function

    Public Function UpdateOpening(ByVal objPro As Model.Acc_Ledger_Master_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        ' Sends only the opening-balance fields, Broker and the detail table, so the other ledger
        ' fields need not be filled on objPro for this call.
        Dim arr As SqlParameter() = New SqlParameter(8) {}
        arr(0) = New SqlParameter("@Account_id", objPro.Account_id)
        arr(1) = New SqlParameter("@Op_Balance", objPro.Op_Balance)
        arr(2) = New SqlParameter("@DrCr", objPro.DrCr)
        arr(3) = New SqlParameter("@OpBalDate", objPro.OpBalDate)
        arr(4) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        arr(5) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        arr(6) = New SqlParameter("@Broker", objPro.Broker)
        arr(7) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        arr(8) = _RetVal

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Opening_QuickUpdate", arr)
        Dim _Account_id As Int64 = Convert.ToInt64(_RetVal.Value)
        Return _Account_id
    End Function
    Public Shared Function ACC_USEIN_OTHER_COMPANY(ByVal _Account_id As Integer) As Integer
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@Account_id", _Account_id)
        arr(1) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        arr(2) = _RetVal
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "ACC_USEIN_OTHER_COMPANY", arr)
        Return Convert.ToInt32(_RetVal.Value)
    End Function
    ''' <summary>
    ''' Sends only the account id, with no company or year, so any scoping happens inside the
    ''' procedure.
    ''' </summary>
    Public Shared Function Delete(ByVal _Account_id As Integer) As Integer
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        Dim arr As SqlParameter() = New SqlParameter(1) {}
        arr(0) = New SqlParameter("@Account_id", _Account_id)
        arr(1) = _RetVal
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Ledger_Master_Delete", arr)
        Return Convert.ToInt32(_RetVal.Value)
    End Function
    Public Shared Function Acc_Ledger_Master_MERGE(ByVal _Account_id As Integer, ByVal _WithAccount_id As Integer) As Integer
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput
        Dim arr As SqlParameter() = New SqlParameter(4) {}
        arr(0) = New SqlParameter("@Account_id", _Account_id)
        arr(1) = New SqlParameter("@WithAccount_id", _WithAccount_id)
        arr(2) = New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId)
        arr(3) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        arr(4) = _RetVal
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Ledger_Master_MERGE", arr)
        Return Convert.ToInt32(_RetVal.Value)
    End Function
    ''' <summary>
    ''' AccountId is a String here while most other methods take numeric ids; the procedure receives
    ''' it as text.
    ''' </summary>
    Public Shared Function GET_Opening_Balance_Detail(ByVal AccountId As String) As DataTable
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@AccountId", AccountId)
        arr(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YearId", CommonDAL.Get_gYearId)
        ' Tables(0) throws if the procedure returns no result set; an empty result set gives an
        ' empty DataTable.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_Opening_Balance_Detail", arr).Tables(0)
        Return dt
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        ' In VB, Nothing compares equal to "", so a Nothing filter takes this branch too.
        ' SearchParam is SQL predicate text that the procedure uses. Rows with INALLFIRM=1 match
        ' any company; others must match the current one. Example with company 3 and an empty
        ' filter: " acc.Comp_Id=case when acc.INALLFIRM=1 then acc.Comp_Id else 3 END".
        If SearchParam = "" Then
            SearchParam = " acc.Comp_Id=case when acc.INALLFIRM=1 then  acc.Comp_Id else  " & CommonDAL.Get_gCompId & " END"
        Else
            ' A caller's filter is joined with " and ", so it must be a complete predicate written
            ' against the alias acc.
            SearchParam = SearchParam & " and acc.Comp_Id=case when acc.INALLFIRM=1 then  acc.Comp_Id else  " & CommonDAL.Get_gCompId & " END"
        End If
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@SearchParam", SearchParam)
        arr(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YearId", CommonDAL.Get_gYearId)
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Acc_Ledger_Master_GetData", arr).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Takes only the company, with no search text or year.
    ''' </summary>
    Public Shared Function GetUnUsedDataTable() As DataTable
        Dim arr As SqlParameter() = New SqlParameter(0) {}
        arr(0) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Acc_Ledger_Master_GetUnUsedData", arr).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Builds the same company predicate as GetDataTable but sends it to a different procedure,
    ''' M_Acc_Ledger_Master_GetData_Search.
    ''' </summary>
    Public Shared Function GetDataTableSEARCH(ByVal SearchParam As String) As DataTable
        If SearchParam = "" Then
            SearchParam = " acc.Comp_Id=case when acc.INALLFIRM=1 then  acc.Comp_Id else  " & CommonDAL.Get_gCompId & " END"
        Else
            SearchParam = SearchParam & " and acc.Comp_Id=case when acc.INALLFIRM=1 then  acc.Comp_Id else  " & CommonDAL.Get_gCompId & " END"
        End If
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@SearchParam", SearchParam)
        arr(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YearId", CommonDAL.Get_gYearId)
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Acc_Ledger_Master_GetData_Search", arr).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Calls the same procedure as GetDataTable but appends no company predicate, so SearchParam
    ''' reaches it exactly as the caller passed it.
    ''' </summary>
    Public Shared Function GetTDSPARTYDataTable(ByVal SearchParam As String) As DataTable
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@SearchParam", SearchParam)
        arr(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YearId", CommonDAL.Get_gYearId)
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Acc_Ledger_Master_GetData", arr).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' The balance computation happens in GetAccBalance for the current company and year. Only the
    ''' first table is returned.
    ''' </summary>
    Public Shared Function GetAccBalance(ByVal Account_id As Integer) As DataTable
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@Account_id", Account_id)
        arr(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YearId", CommonDAL.Get_gYearId)
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "GetAccBalance", arr).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' SearchParam is passed unchanged; unlike GetDataTable, no company predicate is added here.
    ''' </summary>
    Public Shared Function GetMenuDataTable(ByVal SearchParam As String) As DataTable
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@SearchParam", SearchParam)
        arr(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arr(2) = New SqlParameter("@YearId", CommonDAL.Get_gYearId)
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Acc_Ledger_Master_GetData_Menu", arr).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Passes the company and AccId but no year.
    ''' </summary>
    Public Shared Function GetJVLedger(ByVal SearchParam As String, ByVal AccId As Int32) As DataTable
        Dim arr As SqlParameter() = New SqlParameter(2) {}
        arr(0) = New SqlParameter("@SearchParam", SearchParam)
        arr(1) = New SqlParameter("@AccId", AccId)
        arr(2) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)

        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_JV_Ledger_Master_GetData", arr).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Sends no company or year and returns every table in the DataSet, so the caller picks the
    ''' tables by index.
    ''' </summary>
    Public Shared Function GetData_Master(ByVal SearchParam As String) As DataSet
        Dim arr As SqlParameter() = New SqlParameter(0) {}

        arr(0) = New SqlParameter("@SearchParam", SearchParam)

        Dim ds As DataSet = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "Acc_Ledger_GetData_Master", arr)

        Return ds
    End Function


End Class
