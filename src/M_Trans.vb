Imports System.Data.SqlClient
Imports DAL
Imports Model

Public Class M_Trans

    Public Shared Function VNO_INUSE(ByVal _VNO As Integer) As Integer
        ' @RetVal goes in as 0 and is read back after the call, so it stays 0 unless the procedure
        ' assigns it. If the procedure sets it to NULL, the Convert call throws
        ' InvalidCastException. The same holds for every @RetVal method in this class.
        Dim RetVal As New SqlParameter("@RetVal", 0)
        ' The parameter's SQL type is inferred from the boxed Integer 0 as int, so whatever the
        ' procedure writes back arrives as an Int32. The same holds for every @RetVal built this
        ' way, and the Int64 return types elsewhere only widen that Int32.
        RetVal.Direction = ParameterDirection.InputOutput
        ' With CommandType.StoredProcedure, SqlClient binds parameters by name, not by position.
        ' Each name in the array must therefore match a parameter the procedure declares, while
        ' the order of the array has no effect.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@VNO", _VNO), RetVal}
        ' ExecuteNonQuery is called only so that @RetVal gets filled. The affected-row count it
        ' returns is discarded.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "VNO_INUSE", SqlPrams)
        ' No meaning is given here to any particular value. The caller receives whatever number
        ' VNO_INUSE left in @RetVal, or 0 if it left the parameter alone.
        Return Convert.ToInt32(RetVal.Value)
    End Function

    ''' <summary>
    ''' Only the detail table is sent, with no company or year id, unlike Insert_GSTR2 and
    ''' Insert_BARCODEDETAIL.
    ''' </summary>
    Public Function Insert_Book_Design(ByVal objPro As Model.M_Trans_Model) As Int64
        ' An InputOutput @RetVal of type int, set up as in VNO_INUSE, carries the procedure's
        ' result back to this method.
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' The whole DataTable goes in one parameter, so all its rows reach the procedure in a
        ' single call rather than one call per row.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@Dt_Detail", objPro._Dt_Detail), RetVal}

        ' Because @Dt_Detail holds a DataTable, SqlClient sends it as a table-valued parameter.
        ' Its column count, order and types must line up with the table type that
        ' M_Book_Design_Insert declares, or the call fails before the procedure body runs.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Book_Design_Insert", SqlPrams)
        ' This is an instance method, unlike VNO_INUSE. A caller needs an M_Trans object even
        ' though the class keeps no state, and the same holds for every method here that is not
        ' Shared.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    Public Shared Function UPGRADE_LEDGER(ByVal _Year As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' _Year is a String, so it goes as nvarchar under the name @SearchParam. Any conversion to
        ' a numeric year happens inside All_Update_Acc_Credit_Debit, not here.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", _Year), RetVal}
        ' The procedure that runs is All_Update_Acc_Credit_Debit, whose name differs from this
        ' method's. Look there, not for a procedure named UPGRADE_LEDGER, when tracing what the
        ' call changes.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "All_Update_Acc_Credit_Debit", SqlPrams)
        ' The result passes through Int32 before it widens to the Int64 return, so a @RetVal
        ' outside the Int32 range raises OverflowException.
        Return Convert.ToInt32(RetVal.Value)
    End Function

    ''' <summary>
    ''' Deletes by voucher number alone. Neither the session company nor the session year is sent,
    ''' so any narrowing of a VNO to one company or year is up to M_Trans_Delete.
    ''' </summary>
    Public Shared Function Delete(ByVal _VNO As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' _VNO goes as int. Passing a voucher number that does not exist still makes the call; the
        ' outcome then depends only on what M_Trans_Delete does and leaves in @RetVal.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@VNO", _VNO), RetVal}
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Delete", SqlPrams)
        ' Delete returns Integer through Convert.ToInt32, while the insert and update methods
        ' return Int64 through Convert.ToInt64. The value is an Int32 either way.
        Return Convert.ToInt32(RetVal.Value)
    End Function

    ''' <summary>
    ''' The company comes from the session. NP and both date strings go as given.
    ''' </summary>
    Public Shared Function GET_NEXT_PRV_YEARID(ByVal NP As Integer, ByVal fromdate As String, ByVal todate As String) As Integer
        ' Same @RetVal set-up as VNO_INUSE, read back after GET_NEXT_PRV_YEARID runs.
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' Only the company comes from CommonDAL here. Get_gYearId is not sent, so the procedure
        ' has to work from NP and the two date strings rather than from the session year.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@NP", NP), New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@fromdate", fromdate), New SqlParameter("@ToDate", todate), RetVal}
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_NEXT_PRV_YEARID", SqlPrams)
        ' The year id found, or 0 if the procedure never set @RetVal, goes back to the caller as
        ' an Integer.
        Return Convert.ToInt32(RetVal.Value)
    End Function

    Public Shared Function GET_MaxTakaNo(BVNO As Integer, _QUALITYCODE As Integer) As DataTable
        ' Company and year are read from CommonDAL at call time. The same book and quality can
        ' therefore return different rows after the session switches to another company or year.
        ' The argument _QUALITYCODE travels under the name @QUALVNO.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CommonDAL.Get_gCompId), New SqlParameter("@YearId", CommonDAL.Get_gYearId), New SqlParameter("@BVNO", BVNO), New SqlParameter("@QUALVNO", _QUALITYCODE)}
        Dim DT As DataTable
        ' Tables(0) keeps only the first result set and drops any others. It throws
        ' IndexOutOfRangeException if the procedure returns no result set at all. The same holds
        ' for every method here that returns a DataTable.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_MaxTakaNo", SqlPrams).Tables(0)
        ' The DataTable comes back as the procedure produced it. No rows are checked or filtered
        ' here, so an empty table reaches the caller unchanged.
        Return DT
    End Function

    ''' <summary>
    ''' Company and year come from the session, so only the book number varies between calls.
    ''' </summary>
    Public Shared Function GET_ExistingTakaNo(BVNO As Integer) As DataTable
        ' Only BVNO comes from the caller. Both session values are read when the array is built,
        ' not when the class is loaded.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CommonDAL.Get_gCompId), New SqlParameter("@YearId", CommonDAL.Get_gYearId), New SqlParameter("@BVNO", BVNO)}
        Dim DT As DataTable
        ' An empty result table means GET_ExistingTakaNo returned no rows for that book in the
        ' current company and year.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_ExistingTakaNo", SqlPrams).Tables(0)
        Return DT
    End Function

    Public Function M_Trans_INVNOCHECK(ByVal objPro As Model.M_Trans_Model) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' Company and year come from CommonDAL, not from objPro. Whatever company the model object
        ' was filled for, the check runs against the session company and year.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@VNO", objPro._VNO), New SqlParameter("@BOOKVNO", objPro._BOOKVNO), New SqlParameter("@ACCODE", objPro._ACCODE), New SqlParameter("@BILLNO", objPro._BILLNO), New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId), New SqlParameter("@YEARID", CommonDAL.Get_gYearId), New SqlParameter("@BillNoSeries ", objPro._BillNoSeries), New SqlParameter("@BillNoPrefix", objPro._BillNoPrefix), RetVal}

        ' The check and its result are wholly inside M_Trans_INVNOCHECK. This method reads @RetVal
        ' back and attaches no meaning to it.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_INVNOCHECK", SqlPrams)
        ' The result is an Int32 from the int-typed @RetVal, widened to Int64.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' The detail table goes whole, together with the session company and year.
    ''' </summary>
    Public Function Insert_GSTR2(ByVal objPro As Model.M_Trans_Model) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' @Dt_Detail goes as a table-valued parameter, so all GSTR-2 rows reach Insert_GSTR2 in
        ' one round trip. The DataTable's columns must match the table type that the procedure
        ' declares.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@Dt_Detail", objPro._Dt_Detail), New SqlParameter("@CompID", CommonDAL.Get_gCompId), New SqlParameter("@YearId", CommonDAL.Get_gYearId), RetVal}

        ' A failure inside the procedure surfaces here as a SqlException. When that happens, no
        ' @RetVal value is returned to the caller.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Insert_GSTR2", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    ''' <summary>
    ''' The range is given as separate month and year numbers for each end. CompId comes from the
    ''' caller, not from the session.
    ''' </summary>
    Public Shared Function GET_SAVEDGSTR2MONTH(CompId As Integer, FMonth As Integer, FYear As Integer, TMonth As Integer, TYear As Integer) As DataTable
        ' Example: a range from April of year y to March of year y+1 goes as FMonth 4, FYear y,
        ' TMonth 3, TYear y+1. @FMonth sits ahead of @COMPID in the array, which is harmless
        ' because parameters bind by name.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@FMonth", FMonth), New SqlParameter("@COMPID", CompId), New SqlParameter("@FYear", FYear), New SqlParameter("@TMonth", TMonth), New SqlParameter("@TYear", TYear)}


        Dim DT As DataTable
        ' No session value is read in this method, so the result depends only on the five
        ' arguments passed in.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_SAVEDGSTR2MONTH", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' All barcode rows go as one table with the session company and year.
    ''' </summary>
    Public Function Insert_BARCODEDETAIL(ByVal objPro As Model.M_Trans_Model) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' Company and year are sent as @CompID and @YEARID, in that spelling. The barcode rows go
        ' as one table-valued parameter in a single call.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@Dt_Detail", objPro._Dt_Detail), New SqlParameter("@CompID", CommonDAL.Get_gCompId), New SqlParameter("@YEARID", CommonDAL.Get_gYearId), RetVal}

        ' All rows in _Dt_Detail go in one ExecuteNonQuery call. A barcode table with no rows is
        ' still sent, and the procedure then receives an empty table.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Insert_BARCODEDETAIL", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Calls UPDATE_BACKUPDBNAME. CompId is a String here, unlike the Integer company ids
    ''' elsewhere, and goes as given.
    ''' </summary>
    Public Shared Function DATABASEEXPORTUPDATE(CompId As String, FROMDATE As String, TODATE As String, BACKUPDBNAME As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' All four arguments are strings, so the two dates and the backup database name reach
        ' UPDATE_BACKUPDBNAME as nvarchar. Any date parsing happens on the server.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId), New SqlParameter("@FROMDATE", FROMDATE), New SqlParameter("@TODATE", TODATE), New SqlParameter("@BACKUPDBNAME", BACKUPDBNAME), RetVal}
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "UPDATE_BACKUPDBNAME", SqlPrams)
        ' The int result is widened to Int64, as in the other write methods.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Calls UPDATE_RENUMBERING for one book in the session company and year.
    ''' </summary>
    Public Shared Function TRANVNO_RENUMBERING(ByVal BookVno As Integer) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' The book number comes from the caller; company and year come from the session.
        ' Renumbering therefore covers only the book within the current company and year.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CommonDAL.Get_gCompId), New SqlParameter("@YEARID", CommonDAL.Get_gYearId), New SqlParameter("@BOOKVNO", BookVno), RetVal}
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "UPDATE_RENUMBERING", SqlPrams)
        ' Convert.ToInt64 widens the Int32 that UPDATE_RENUMBERING leaves in @RetVal.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Same parameters as TRANVNO_RENUMBERING, but sent to UPDATE_RENUMBERING_MLEDGER as a separate
    ''' procedure call.
    ''' </summary>
    Public Shared Function UPDATE_RENUMBERING_MLEDGER(ByVal BookVno As Integer) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' Neither this method nor TRANVNO_RENUMBERING passes a transaction. Calling one after the
        ' other does not, by anything in this code, tie the two procedures together.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CommonDAL.Get_gCompId), New SqlParameter("@YEARID", CommonDAL.Get_gYearId), New SqlParameter("@BOOKVNO", BookVno), RetVal}
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "UPDATE_RENUMBERING_MLEDGER", SqlPrams)
        ' Returns UPDATE_RENUMBERING_MLEDGER's @RetVal, widened to Int64.
        Return Convert.ToInt64(RetVal.Value)
    End Function


    Public Function InsertM_Trans(ByVal objPro As Model.M_Trans_Model) As Int64
        ' @RetVal is int-typed, as in VNO_INUSE, so the returned number fits Int32 even though the
        ' function returns Int64.
        Dim RetVal As New SqlParameter("@RetVal", 0)
        ' InputOutput makes the starting 0 travel in with the call, so the procedure receives a
        ' defined value even if it only reads @RetVal.
        RetVal.Direction = ParameterDirection.InputOutput
        ' The header fields and both detail tables, _Dt_Detail and _Dt_Qnty_Detail, go to
        ' M_Trans_Insert in a single call. Company and year come from the session, not from
        ' objPro. The session user is sent as @CBY.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@INOUT", "IN"),
        New SqlParameter("@BOOKVNO", objPro._BOOKVNO),
        New SqlParameter("@ACCODE", objPro._ACCODE),
        New SqlParameter("@BROKACCODE1", objPro._BROKACCODE1),
        New SqlParameter("@BROKACCODE2", objPro._BROKACCODE2),
        New SqlParameter("@BROKACCODE3", objPro._BROKACCODE3),
        New SqlParameter("@EDATE", objPro._EDATE),
        New SqlParameter("@DUEDATE", objPro._DUEDATE),
        New SqlParameter("@BILLNO", objPro._BILLNO),
        New SqlParameter("@LOTNO", objPro._LOTNO),
        New SqlParameter("@GROSSAMT", objPro._GROSSAMT),
        New SqlParameter("@ADDP1", objPro._ADDp1),
        New SqlParameter("@ADDP2", objPro._ADDp2),
        New SqlParameter("@ADDP3", objPro._ADDp3),
        New SqlParameter("@ADDP4", objPro._ADDp4),
        New SqlParameter("@ADDP5", objPro._ADDp5),
        New SqlParameter("@ADDP6", objPro._ADDp6),
        New SqlParameter("@ADDP7", objPro._ADDP7),
        New SqlParameter("@ADDP8", objPro._ADDP8),
        New SqlParameter("@ADDA1", objPro._ADDa1),
        New SqlParameter("@ADDA2", objPro._ADDa2),
        New SqlParameter("@ADDA3", objPro._ADDa3),
        New SqlParameter("@ADDA4", objPro._ADDa4),
        New SqlParameter("@ADDA5", objPro._ADDa5),
        New SqlParameter("@ADDA6", objPro._ADDa6),
        New SqlParameter("@ADDA7", objPro._ADDa7),
        New SqlParameter("@ADDA8", objPro._ADDa8),
        New SqlParameter("@NETAMT", objPro._NETAMT),
        New SqlParameter("@REMARK1", objPro._REMARK1),
        New SqlParameter("@REMARK2", objPro._REMARK2),
        New SqlParameter("@REMARK3", objPro._REMARK3),
        New SqlParameter("@CHALNO", objPro._CHALNO),
        New SqlParameter("@CHALDATE", objPro._CHALDATE),
        New SqlParameter("@CRDRNO", objPro._CRDRNO),
        New SqlParameter("@CRDRDATE", objPro._CRDRDATE),
        New SqlParameter("@ORDERNO", objPro._ORDERNO),
        New SqlParameter("@ORDERDATE", objPro._ORDERDATE),
        New SqlParameter("@AGAINSTNO", objPro._AGAINSTNO),
        New SqlParameter("@AGAINSTDATE", objPro._AGAINSTDATE),
        New SqlParameter("@LOCATVNO", objPro._LOCATVNO),
        New SqlParameter("@TRNSACCODE", objPro._TRNSACCODE),
        New SqlParameter("@TRNSDATE", objPro._TRNSDATE),
        New SqlParameter("@LRNO", objPro._LRNO),
        New SqlParameter("@SELFNO", objPro._SELFNO),
        New SqlParameter("@FREIGHT", objPro._TRANAMT),
        New SqlParameter("@WEIGHT", objPro._WEIGHT),
        New SqlParameter("@AGBVNO", objPro._AGBVNO),
        New SqlParameter("@TRANAMT", objPro._TRANAMT),
        New SqlParameter("@AC1ACCODE", objPro._AC1ACCODE),
        New SqlParameter("@ACAMT1P", objPro._ACAMT1P),
        New SqlParameter("@ACAMT1", objPro._ACAMT1),
        New SqlParameter("@ONACCODE", objPro._ONACCODE),
        New SqlParameter("@VEHICLENO", objPro._VEHICLENO),
        New SqlParameter("@TCGST", objPro._TCGST),
        New SqlParameter("@TCGSTP", objPro._TCGSTP),
        New SqlParameter("@TSGST", objPro._TSGST),
        New SqlParameter("@TSGSTP", objPro._TSGSTP),
        New SqlParameter("@TIGST", objPro._TIGST),
        New SqlParameter("@TIGSTP", objPro._TIGSTP),
        New SqlParameter("@TDSP", objPro._TDSP),
        New SqlParameter("@TDS", objPro._TDS),
        New SqlParameter("@TCESS", objPro._TCESS),
        New SqlParameter("@TCESSP", objPro._TCESSP),
        New SqlParameter("@RCM", objPro._RCM),
        New SqlParameter("@INVTYPE", objPro._INVTYPE),
        New SqlParameter("@ROUNDING", objPro._Rounding),
        New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId),
        New SqlParameter("@CDACCODE", objPro._CDACCODE),
        New SqlParameter("@CDREASON", objPro._CDREASON),
        New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
        New SqlParameter("@BillNoSeries ", objPro._BillNoSeries),
        New SqlParameter("@EwayNo ", objPro._EwayNo),
        New SqlParameter("@BillNoPrefix", objPro._BillNoPrefix),
        New SqlParameter("@RCVCASH", objPro._RCVCASH),
        New SqlParameter("@RCVCARD", objPro._RCVCARD),
        New SqlParameter("@RCVCHEQUE", objPro._RCVCHEQUE),
        New SqlParameter("@RCVWALLET", objPro._RCVWALLET),
        New SqlParameter("@RCVCOUPON", objPro._RCVCOUPON),
        New SqlParameter("@APCODE ", objPro._APCODE),
        New SqlParameter("@PAYMENTTERMS", objPro._PAYMENTTERMS),
        New SqlParameter("@DELIVERYMODE", objPro._DELIVERYMODE),
        New SqlParameter("@MODEOFSHIPMENT", objPro._MODEOFSHIPMENT),
        New SqlParameter("@TOLERANCE", objPro._TOLERANCE),
        New SqlParameter("@PINO", objPro._PINO),
        New SqlParameter("@widhth", objPro._widhth),
        New SqlParameter("@CURRENCY", objPro._CURRENCY),
        New SqlParameter("@CRATE", objPro._CRATE),
        New SqlParameter("@Portcode ", objPro._Portcode),
        New SqlParameter("@ShipBillNo", objPro._ShipBillNo),
        New SqlParameter("@ShipDate", objPro._ShipDate),
        New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
        New SqlParameter("@Dt_Qnty_Detail", objPro._Dt_Qnty_Detail),
        New SqlParameter("@CBY", CommonDAL.Get_gLogId),
        RetVal}

        ' The header and both detail tables travel in the same call. Whether they are written
        ' together or in separate steps is decided inside M_Trans_Insert, since no transaction is
        ' passed from here.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Insert", SqlPrams)
        ' The Int32 from @RetVal is widened and returned. If M_Trans_Insert set it to NULL,
        ' Convert.ToInt64 throws, as described for VNO_INUSE.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    Public Function UpdateM_Trans(ByVal objPro As Model.M_Trans_Model) As Int64
        ' Same int-typed InputOutput @RetVal as InsertM_Trans.
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' objPro._VNO must name the voucher to change. Everything else in the header and both
        ' detail tables is sent from objPro as it stands at call time.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@VNO", objPro._VNO),
        New SqlParameter("@INOUT", "IN"),
        New SqlParameter("@BOOKVNO", objPro._BOOKVNO),
        New SqlParameter("@ACCODE", objPro._ACCODE),
        New SqlParameter("@BROKACCODE1", objPro._BROKACCODE1),
        New SqlParameter("@BROKACCODE2", objPro._BROKACCODE2),
        New SqlParameter("@BROKACCODE3", objPro._BROKACCODE3),
        New SqlParameter("@EDATE", objPro._EDATE),
        New SqlParameter("@DUEDATE", objPro._DUEDATE),
        New SqlParameter("@BILLNO", objPro._BILLNO),
        New SqlParameter("@LOTNO", objPro._LOTNO),
        New SqlParameter("@GROSSAMT", objPro._GROSSAMT),
        New SqlParameter("@ADDP1", objPro._ADDp1),
        New SqlParameter("@ADDP2", objPro._ADDp2),
        New SqlParameter("@ADDP3", objPro._ADDp3),
        New SqlParameter("@ADDP4", objPro._ADDp4),
        New SqlParameter("@ADDP5", objPro._ADDp5),
        New SqlParameter("@ADDP6", objPro._ADDp6),
        New SqlParameter("@ADDP7", objPro._ADDP7),
        New SqlParameter("@ADDP8", objPro._ADDP8),
        New SqlParameter("@ADDA1", objPro._ADDa1),
        New SqlParameter("@ADDA2", objPro._ADDa2),
        New SqlParameter("@ADDA3", objPro._ADDa3),
        New SqlParameter("@ADDA4", objPro._ADDa4),
        New SqlParameter("@ADDA5", objPro._ADDa5),
        New SqlParameter("@ADDA6", objPro._ADDa6),
        New SqlParameter("@ADDA7", objPro._ADDa7),
        New SqlParameter("@ADDA8", objPro._ADDa8),
        New SqlParameter("@NETAMT", objPro._NETAMT),
        New SqlParameter("@REMARK1", objPro._REMARK1),
        New SqlParameter("@REMARK2", objPro._REMARK2),
        New SqlParameter("@REMARK3", objPro._REMARK3),
        New SqlParameter("@CHALNO", objPro._CHALNO),
        New SqlParameter("@CHALDATE", objPro._CHALDATE),
        New SqlParameter("@CRDRNO", objPro._CRDRNO),
        New SqlParameter("@CRDRDATE", objPro._CRDRDATE),
        New SqlParameter("@ORDERNO", objPro._ORDERNO),
        New SqlParameter("@ORDERDATE", objPro._ORDERDATE),
        New SqlParameter("@AGAINSTNO", objPro._AGAINSTNO),
        New SqlParameter("@AGAINSTDATE", objPro._AGAINSTDATE),
        New SqlParameter("@LOCATVNO", objPro._LOCATVNO),
        New SqlParameter("@TRNSACCODE", objPro._TRNSACCODE),
        New SqlParameter("@TRNSDATE", objPro._TRNSDATE),
        New SqlParameter("@LRNO", objPro._LRNO),
        New SqlParameter("@SELFNO", objPro._SELFNO),
        New SqlParameter("@FREIGHT", objPro._TRANAMT),
        New SqlParameter("@WEIGHT", objPro._WEIGHT),
        New SqlParameter("@AGBVNO", objPro._AGBVNO),
        New SqlParameter("@TRANAMT", objPro._TRANAMT),
        New SqlParameter("@AC1ACCODE", objPro._AC1ACCODE),
        New SqlParameter("@ACAMT1P", objPro._ACAMT1P),
        New SqlParameter("@ACAMT1", objPro._ACAMT1),
        New SqlParameter("@ONACCODE", objPro._ONACCODE),
        New SqlParameter("@VEHICLENO", objPro._VEHICLENO),
        New SqlParameter("@TCGST", objPro._TCGST),
        New SqlParameter("@TCGSTP", objPro._TCGSTP),
        New SqlParameter("@TSGST", objPro._TSGST),
        New SqlParameter("@TSGSTP", objPro._TSGSTP),
        New SqlParameter("@TIGST", objPro._TIGST),
        New SqlParameter("@TIGSTP", objPro._TIGSTP),
        New SqlParameter("@TDSP", objPro._TDSP),
        New SqlParameter("@TDS", objPro._TDS),
        New SqlParameter("@TCESS", objPro._TCESS),
        New SqlParameter("@TCESSP", objPro._TCESSP),
        New SqlParameter("@RCM", objPro._RCM),
        New SqlParameter("@INVTYPE", objPro._INVTYPE),
        New SqlParameter("@ROUNDING", objPro._Rounding),
        New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId),
        New SqlParameter("@CDACCODE", objPro._CDACCODE),
        New SqlParameter("@CDREASON", objPro._CDREASON),
        New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
        New SqlParameter("@BillNoSeries ", objPro._BillNoSeries),
        New SqlParameter("@EwayNo ", objPro._EwayNo),
        New SqlParameter("@BillNoPrefix", objPro._BillNoPrefix),
        New SqlParameter("@RCVCASH", objPro._RCVCASH),
        New SqlParameter("@RCVCARD", objPro._RCVCARD),
        New SqlParameter("@RCVCHEQUE", objPro._RCVCHEQUE),
        New SqlParameter("@RCVWALLET", objPro._RCVWALLET),
        New SqlParameter("@RCVCOUPON", objPro._RCVCOUPON),
        New SqlParameter("@APCODE ", objPro._APCODE),
        New SqlParameter("@PAYMENTTERMS", objPro._PAYMENTTERMS),
        New SqlParameter("@DELIVERYMODE", objPro._DELIVERYMODE),
        New SqlParameter("@MODEOFSHIPMENT", objPro._MODEOFSHIPMENT),
        New SqlParameter("@TOLERANCE", objPro._TOLERANCE),
        New SqlParameter("@PINO", objPro._PINO),
        New SqlParameter("@widhth", objPro._widhth),
        New SqlParameter("@CURRENCY", objPro._CURRENCY),
        New SqlParameter("@CRATE", objPro._CRATE),
        New SqlParameter("@Portcode ", objPro._Portcode),
        New SqlParameter("@ShipBillNo", objPro._ShipBillNo),
        New SqlParameter("@ShipDate", objPro._ShipDate),
        New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
        New SqlParameter("@Dt_Qnty_Detail", objPro._Dt_Qnty_Detail),
        New SqlParameter("@MBY", CommonDAL.Get_gLogId),
        RetVal}

        ' All header fields and both detail tables reach M_Trans_Update in one call, so changed
        ' rows go with the header.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Update", SqlPrams)
        ' M_Trans_Update's result is returned as Int64 from the Int32 in @RetVal.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Company and year come from the arguments here, not from the session, so the row touched
    ''' depends only on what the caller passes. Unlike M_Trans_Update_EwayNo, EwayNo is sent whole
    ''' without cutting at a comma.
    ''' </summary>
    Public Function M_Trans_Update_EInvNo(CompId As Integer, BillNo As String, AckNo As String, IRN As String, SignedInvoice As String, SignedQRCode As String, YearId As Integer, BookVno As Integer, EwayNo As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' SignedInvoice and SignedQRCode go as plain strings. SqlClient sizes string parameters to
        ' their values, so whether long payloads are cut depends on the lengths the procedure
        ' declares for them.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId), New SqlParameter("@BillNo", BillNo), New SqlParameter("@AckNo", AckNo), New SqlParameter("@IRN", IRN), New SqlParameter("@SignedInvoice", SignedInvoice), New SqlParameter("@SignedQRCode", SignedQRCode), New SqlParameter("@EwayNo", EwayNo), New SqlParameter("@YearId", YearId), New SqlParameter("@BookVno", BookVno), RetVal}

        ' AckNo, IRN, the signed data and EwayNo are all written in this single call.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Update_EInvNo", SqlPrams)
        ' Returns the @RetVal of M_Trans_Update_EInvNo as Int64.
        Return Convert.ToInt64(RetVal.Value)
    End Function
    ''' <summary>
    ''' Stores an e-way bill number against a bill that is picked by company, year, book and bill
    ''' number, all taken from the arguments rather than the session.
    ''' </summary>
    Public Function M_Trans_Update_EwayNo(CompId As Integer, BillNo As String, EwayNo As String, YearId As Integer, BookVno As Integer) As Int64
        ' Only the text before the first comma is stored, so "A,B" is saved as "A". A value
        ' without a comma passes whole and an empty string stays empty. Nothing throws
        ' NullReferenceException before any database call is made.
        EwayNo = EwayNo.Split(","c)(0)
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' The trimmed EwayNo goes in this array; BillNo goes as given.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId), New SqlParameter("@BillNo", BillNo), New SqlParameter("@EwayNo", EwayNo), New SqlParameter("@YearId", YearId), New SqlParameter("@BookVno", BookVno), RetVal}

        ' Only the part kept by the Split reaches M_Trans_Update_EwayNo.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Update_EwayNo", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    ''' <summary>
    ''' Sets or clears a BRC date on one voucher. VNO and the session company are the only keys
    ''' sent; no year id goes.
    ''' </summary>
    Public Function M_LEDGER_BRCDATE_UPDATE(ByVal VNO As Integer, ByVal BRCDATE As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' An empty BRCDATE is sent as SQL NULL rather than as an empty string. VB's = treats
        ' Nothing as equal to "", so Nothing also becomes NULL. Any other text goes as given and
        ' must be a date SQL Server can convert.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CommonDAL.Get_gCompId),
        New SqlParameter("@VNO", VNO),
        New SqlParameter("@BRCDATE", IIf(BRCDATE = "", DBNull.Value, BRCDATE)),
        RetVal}

        ' A date SQL Server cannot convert from the string raises a SqlException here, before any
        ' @RetVal is read.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LEDGER_BRCDATE_UPDATE", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    Public Function M_LEDGER_RECONSILATION_UPDATE(ByVal ACCOUNT_ID As Integer, ByVal BRCDATE As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' An empty or Nothing BRCDATE goes as SQL NULL, as in M_LEDGER_BRCDATE_UPDATE. Here the
        ' company goes as @COMPCOE together with the session year.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPCOE", CommonDAL.Get_gCompId),
        New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
        New SqlParameter("@ACCOUNT_ID", ACCOUNT_ID),
        New SqlParameter("@RCDATE", IIf(BRCDATE = "", DBNull.Value, BRCDATE)),
        RetVal}
        ' Returns the procedure's @RetVal as Int64.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LEDGER_RECONSILATION_UPDATE", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Marks a GSTR-2 voucher as reconciled or clears it. VNO, GSTINNO and TAXVALUE go with the
    ''' date, and TAXVALUE, a Double, goes as float.
    ''' </summary>
    Public Function M_GSTR2_RECONSILATION_UPDATE(ByVal VNO As Integer, ByVal RCDATE As String, ByVal GSTINNO As String, TAXVALUE As Double) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' An empty or Nothing RCDATE goes as SQL NULL. The company is sent as @COMPCOE with no
        ' year id.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPCOE", CommonDAL.Get_gCompId),
        New SqlParameter("@VNO", VNO),
        New SqlParameter("@GSTINNO", GSTINNO),
        New SqlParameter("@TAXVALUE", TAXVALUE),
        New SqlParameter("@RCDATE", IIf(RCDATE = "", DBNull.Value, RCDATE)),
        RetVal}
        ' No year id is sent, so VNO and the session company are the only identifiers here.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_GSTR2_RECONSILATION_UPDATE", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    ''' <summary>
    ''' Same parameters as M_LEDGER_RECONSILATION_UPDATE plus mdl, sent to its own procedure,
    ''' M_TRANSACTIONLEDGER_RECONSILATION_UPDATE.
    ''' </summary>
    Public Function M_TRANSACTIONLEDGER_RECONSILATION_UPDATE(ByVal ACCOUNT_ID As Integer, ByVal BRCDATE As String, ByVal mdl As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' An empty or Nothing BRCDATE goes as SQL NULL. mdl is passed through unchanged alongside
        ' the session company and year.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPCOE", CommonDAL.Get_gCompId),
        New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
        New SqlParameter("@ACCOUNT_ID", ACCOUNT_ID),
        New SqlParameter("@mdl", mdl),
        New SqlParameter("@RCDATE", IIf(BRCDATE = "", DBNull.Value, BRCDATE)),
        RetVal}
        ' Returns @RetVal widened to Int64.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_TRANSACTIONLEDGER_RECONSILATION_UPDATE", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' TF is sent as a Boolean alongside VNO, mdl and the session company and year.
    ''' </summary>
    Public Function M_DISPLAYINOUTSTANDING_UPDATE(ByVal VNO As Integer, ByVal TF As Boolean, ByVal mdl As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' TF is a Boolean, so SqlClient infers bit: True arrives as 1 and False as 0. Company and
        ' year come from the session.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPCOE", CommonDAL.Get_gCompId),
        New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
        New SqlParameter("@VNO", VNO),
        New SqlParameter("@mdl", mdl),
        New SqlParameter("@TF", TF),
        RetVal}
        ' Returns M_DISPLAYINOUTSTANDING_UPDATE's @RetVal as Int64.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_DISPLAYINOUTSTANDING_UPDATE", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' The whole detail table goes with only the session company. No year id is sent.
    ''' </summary>
    Public Function M_Trans_MultipleRecordUpdate(ByVal objPro As Model.M_Trans_Model) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' @Dt_Detail goes as a table-valued parameter, so every row is updated through one call
        ' rather than one call per row. Its columns must match the procedure's table type.
        Dim SqlPrams As SqlParameter() = {New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
        New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId), RetVal}

        ' Returns M_Trans_MultipleRecordUpdate's @RetVal as Int64.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_MultipleRecordUpdate", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Same parameter shape as M_Trans_MultipleRecordUpdate, sent to the detail procedure. No year
    ''' id is sent.
    ''' </summary>
    Public Function M_Trans_MultipleDetailRecordUpdate(ByVal objPro As Model.M_Trans_Model) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        ' As in M_Trans_MultipleRecordUpdate, the whole detail table goes as a table-valued
        ' parameter with the session company.
        Dim SqlPrams As SqlParameter() = {New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
        New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId), RetVal}

        ' Returns M_Trans_MultipleDetailRecordUpdate's @RetVal as Int64.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_MultipleDetailRecordUpdate", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    ''' <summary>
    ''' Sends one search string and returns the first result table. The content and format of
    ''' SearchParam are defined by GetInvDtlForEway and are not checked here.
    ''' </summary>
    Public Function GetInvDtlForEway(ByVal SearchParam As String) As DataTable
        ' No session value is added, so any company or year filter has to be carried inside
        ' SearchParam.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetInvDtlForEway", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Same shape as GetInvDtlForEway, but runs GetInvDtlForEINV. No session values are sent, so
    ''' any filter must be inside SearchParam.
    ''' </summary>
    Public Function GetInvDtlForEINV(ByVal SearchParam As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetInvDtlForEINV", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' All four values go as strings, including Accode and GstDate, so any conversion happens in
    ''' the procedure.
    ''' </summary>
    Public Shared Function Get_BarcodeDetail(ByVal SearchParam As String, Optional ByVal TopRecord As String = "", Optional ByVal Accode As String = "1", Optional ByVal GstDate As String = "12/12/2100") As DataTable
        ' With all defaults, TopRecord is an empty string, Accode is "1" and GstDate is
        ' "12/12/2100". That date has day and month both 12, so it reads the same whether the
        ' server parses it day-first or month-first.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam), New SqlParameter("@topRecord", TopRecord), New SqlParameter("@ACCODE", Accode), New SqlParameter("@GstDate", GstDate)}
        Dim DT As DataTable
        ' Each string goes as nvarchar, so an empty TopRecord reaches the procedure as an empty
        ' string, not as NULL.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_BarcodeDetail", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' Calls Get_VoucherNo. BVNO and Prefix go as strings, and company and year come from the
    ''' caller.
    ''' </summary>
    Public Shared Function GetVoucherNo(ByVal CompId As Integer, ByVal YearId As Integer, ByVal BVNO As String, ByVal Prefix As String) As DataTable
        ' Example: CompId 1, YearId 2, BVNO "5" and Prefix "" send all four values. The empty
        ' Prefix goes as an empty string, not NULL, because nothing here converts it.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId), New SqlParameter("@YearId", YearId), New SqlParameter("@BVNO", BVNO), New SqlParameter("@Prefix", Prefix)}
        Dim DT As DataTable
        ' Company and year come only from the arguments, so a voucher number can be looked up for
        ' a company other than the session one.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_VoucherNo", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Calls M_Trans_GetData. OutColumn defaults to the string "0", not a number.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String, Optional OutColumn As String = "0") As DataTable
        ' OutColumn goes as nvarchar. Omitting it sends the string "0", which overrides any
        ' default M_Trans_GetData declares for @OutColumn.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam), New SqlParameter("@OutColumn", OutColumn)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_GetData", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Calls M_Trans_GetData_Detail for one book in the session company and year.
    ''' </summary>
    Public Shared Function GetDetailDataTable(ByVal BVNO As Integer) As DataTable
        ' BVNO is the only argument; CompId and YearId are read from CommonDAL when the call is
        ' made.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@YearId", CommonDAL.Get_gYearId), New SqlParameter("@BVNO", BVNO)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_GetData_Detail", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Calls M_Trans_Einv_GetData with only the search text.
    ''' </summary>
    Public Shared Function GetEinvDataTable(ByVal SearchParam As String) As DataTable
        ' Only the search text is sent. Any company or year limit must be carried inside
        ' SearchParam.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Einv_GetData", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Calls M_Trans_Eway_GetData with only the search text.
    ''' </summary>
    Public Shared Function GetEWAYDataTable(ByVal SearchParam As String) As DataTable
        ' Same shape as GetEinvDataTable, but runs M_Trans_Eway_GetData.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Eway_GetData", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' Returns the whole DataSet from GET_PL_REPORT, so callers reach each result set by its
    ''' position. CompId comes from the caller but the year from the session, so a report for
    ''' another company still uses the session year id.
    ''' </summary>
    Public Shared Function GET_PL_REPORT(ByVal CompId As Integer, ByVal SearchParam As String, ByVal RptType As String, ByVal Mnth As Integer, ByVal _Date As String, ByVal P_YearData As Integer, ByVal _FDate As String) As DataSet
        ' Mnth and P_YearData go as int. _Date and _FDate go as strings and are converted by the
        ' procedure.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId),
        New SqlParameter("@RptType", RptType),
        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
        New SqlParameter("@Mnth", Mnth),
        New SqlParameter("@Date", _Date),
        New SqlParameter("@P_YearData", P_YearData),
        New SqlParameter("@FDate", _FDate)}

        Dim DS As DataSet
        ' All result sets stay in the DataSet, in the order the procedure emits them.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_PL_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Same parameters as GET_PL_REPORT but calls GET_PL_REPORT1. CompId comes from the caller and
    ''' the year from the session.
    ''' </summary>
    Public Shared Function GET_PL_REPORT1(ByVal CompId As Integer, ByVal SearchParam As String, ByVal RptType As String, ByVal Mnth As Integer, ByVal _Date As String, ByVal P_YearData As Integer, ByVal _FDate As String) As DataSet
        ' The same seven values as in GET_PL_REPORT, bound by name, so the two procedures must
        ' declare matching parameter names.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId),
        New SqlParameter("@RptType", RptType),
        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
        New SqlParameter("@Mnth", Mnth),
        New SqlParameter("@Date", _Date),
        New SqlParameter("@P_YearData", P_YearData),
        New SqlParameter("@FDate", _FDate)}

        Dim DS As DataSet
        ' Returns every result set from GET_PL_REPORT1.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_PL_REPORT1", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Like GET_PL_REPORT without the from-date. Five values from the arguments plus the session
    ''' year go to GET_BALANCESHEET_REPORT.
    ''' </summary>
    Public Shared Function GET_BALANCESHEET_REPORT(ByVal CompId As Integer, ByVal SearchParam As String, ByVal RptType As String, ByVal Mnth As Integer, ByVal _Date As String, ByVal P_YearData As Integer) As DataSet
        ' @YearId comes from CommonDAL even though CompId is an argument, as in the other report
        ' methods of this shape.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId),
        New SqlParameter("@RptType", RptType),
        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
        New SqlParameter("@Mnth", Mnth),
        New SqlParameter("@Date", _Date),
        New SqlParameter("@P_YearData", P_YearData)}

        Dim DS As DataSet
        ' The DataSet keeps every result set for the caller to read by index.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BALANCESHEET_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Same parameters as GET_BALANCESHEET_REPORT, sent to the print procedure.
    ''' </summary>
    Public Shared Function GET_BALANCESHEET_REPORT_PRINT(ByVal CompId As Integer, ByVal SearchParam As String, ByVal RptType As String, ByVal Mnth As Integer, ByVal _Date As String, ByVal P_YearData As Integer) As DataSet
        ' Identical array to GET_BALANCESHEET_REPORT. The two differ only in the procedure name
        ' passed to ExecuteDataset.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId),
        New SqlParameter("@RptType", RptType),
        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
        New SqlParameter("@Mnth", Mnth),
        New SqlParameter("@Date", _Date),
        New SqlParameter("@P_YearData", P_YearData)}

        Dim DS As DataSet
        ' Returns all result sets of GET_BALANCESHEET_REPORT_PRINT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BALANCESHEET_REPORT_PRINT", SqlPrams)
        Return DS
    End Function
    Public Shared Function GET_PL_REPORT_PRINT(ByVal CompId As Integer, ByVal SearchParam As String, ByVal RptType As String, ByVal Mnth As Integer, ByVal _Date As String, ByVal P_YearData As Integer) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId),
        New SqlParameter("@RptType", RptType),
        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
        New SqlParameter("@Mnth", Mnth),
        New SqlParameter("@Date", _Date),
        New SqlParameter("@P_YearData", P_YearData)}

        Dim DS As DataSet
        ' Returns every result set of GET_PL_REPORT_PRINT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_PL_REPORT_PRINT", SqlPrams)
        Return DS
    End Function
    Public Shared Function GET_GST_SUMMARY_REPORT(ByVal _Wise As String, ByVal _BOOKVNO As Integer, ByVal _FromDate As String, ByVal _ToDate As String, ByVal _GSTTYPE As String, ByVal _Location As String) As DataSet
        ' _BOOKVNO goes as int; _GSTTYPE and _Location go as strings exactly as passed.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                                        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
                                        New SqlParameter("@FromDateField", _FromDate),
                                        New SqlParameter("@ToDateField", _ToDate),
                                        New SqlParameter("@RptType1", _Wise),
                                        New SqlParameter("@BookVNo", _BOOKVNO),
                                        New SqlParameter("@GSTTYPE", _GSTTYPE),
                                        New SqlParameter("@Location", _Location)}

        Dim DS As DataSet
        ' The DataSet with every result set goes back to the caller.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GST_SUMMARY_REPORT", SqlPrams)
        Return DS
    End Function

    ''' <summary>
    ''' No company or year id is sent. partyField and the two dates are the only values passed.
    ''' </summary>
    Public Shared Function GET_SALE_MINUS_PURCHASE_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        ' partyField keeps its own name here as @partyField, while some other report methods send
        ' the same kind of filter as @SearchParam.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE)}

        Dim DS As DataSet
        ' Returns every result set of GET_SALE_MINUS_PURCHASE_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_SALE_MINUS_PURCHASE_REPORT", SqlPrams)
        Return DS
    End Function

    ''' <summary>
    ''' Sends no parameters at all, not even the session company or year.
    ''' </summary>
    Public Shared Function ENTRYCHECK() As DataTable
        Dim DT As DataTable
        ' The ExecuteDataset overload without a parameter array is used, so the procedure runs
        ' with only its own defaults.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "ENTRYCHECK").Tables(0)
        Return DT
    End Function
    Public Shared Function GET_LEDGER_REPORT(ByVal CompId As Integer, ByVal SearchParam As String,
                                             ByVal RptType As String, ByVal RptType1 As String, ByVal Mnth As Integer, ByVal GrpId As Integer, ByVal FROMDATE As String,
                                              ByVal TODATE As String, ByVal P_YearData As Integer, Optional pnlledger As Integer = 0) As DataTable

        ' CompId comes from the caller and the year from the session. RptType1 is listed before
        ' RptType, which has no effect because parameters bind by name.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CompId), New SqlParameter("@SearchParam", SearchParam),
                                        New SqlParameter("@RptType1", RptType1),
                                          New SqlParameter("@RptType", RptType),
                                        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
                                        New SqlParameter("@Mnth", Mnth),
                                          New SqlParameter("@GroupId", GrpId),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@P_YearData", P_YearData), New SqlParameter("@pnlledger", pnlledger)}
        Dim DT As DataTable
        ' Omitting pnlledger still sends 0. The procedure never falls back on a default of its own
        ' for @pnlledger.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_LEDGER_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function

    Public Shared Function GET_DAYBOOK_REPORT(ByVal TODATE As String) As DataTable

        ' TODATE is the only caller value, so the day book always covers the session company and
        ' year.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                                        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
                                        New SqlParameter("@DateField", TODATE)}
        Dim DT As DataTable
        ' An empty table means no entries were returned for that date.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_DAYBOOK_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' Sends the same parameters as GET_LEDGER_REPORT except that the company comes from the
    ''' session. No P_YearData or pnlledger is sent.
    ''' </summary>
    Public Shared Function GET_BANK_RECONSILATION_REPORT(ByVal SearchParam As String, ByVal RptType As String,
                                             ByVal RptType1 As String, ByVal Mnth As Integer, ByVal GrpId As Integer, ByVal FROMDATE As String,
                                              ByVal TODATE As String) As DataTable

        ' The company is read from CommonDAL here, unlike GET_LEDGER_REPORT, so this report cannot
        ' be run for another company.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@SearchParam", SearchParam),
                                        New SqlParameter("@RptType1", RptType1),
                                          New SqlParameter("@RptType", RptType),
                                        New SqlParameter("@YearId", CommonDAL.Get_gYearId),
                                        New SqlParameter("@Mnth", Mnth),
                                          New SqlParameter("@GroupId", GrpId),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE)}
        Dim DT As DataTable
        ' Returns the first result table from GET_BANK_RECONSILATION_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BANK_RECONSILATION_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' The signature takes TODATE before FROMDATE, the reverse of most methods here. Positional
    ''' callers must pass the end date first, while the array sends each date under its own name.
    ''' </summary>
    Public Shared Function GET_LEDGERSTOCK_REPORT(ByVal QualityId As Integer, ByVal CompId As Integer, ByVal RptType1 As String, ByVal TODATE As String, ByVal FROMDATE As String) As DataTable

        ' CompId comes from the caller; no year id is sent.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@QualityId", QualityId),
                                            New SqlParameter("@CompId", CompId),
                                            New SqlParameter("@RptType1", RptType1),
                                            New SqlParameter("@FromDateField", FROMDATE),
                                            New SqlParameter("@ToDateField", TODATE)}

        Dim DT As DataTable
        ' Returns the first table of GET_LEDGERSTOCK_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_LEDGERSTOCK_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' Calls GET_STOCK with the session company and an end date only.
    ''' </summary>
    Public Shared Function GET_STOCK_REPORT(ByVal QualityId As Integer, ByVal TODATE As String) As DataTable

        ' Only the end date is sent, so the stock figures run up to TODATE with no start bound
        ' passed from here.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@QualityId", QualityId),
                                            New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                                            New SqlParameter("@ToDateField", TODATE)}
        Dim DT As DataTable
        ' The procedure name, GET_STOCK, differs from this method's name.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' type must equal one of the four labels below to pick a special procedure. Any other value,
    ''' Nothing included, falls through to GET_STOCK_PRINT. All five procedures receive the same
    ''' four parameters.
    ''' </summary>
    Public Shared Function GET_STOCK_PRINT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal type As String) As DataSet
        ' One array is built before the branch and handed to whichever procedure is chosen, so all
        ' five receive identical names and values.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                         New SqlParameter("@CompId", CommonDAL.Get_gCompId)}

        Dim DS As DataSet
        ' Example: "STOCK FIFO SYSTEM " with a trailing space matches none of the four labels and
        ' goes to GET_STOCK_PRINT.
        If type = "STOCK FIFO SYSTEM" Then
            DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK_FIFO", SqlPrams)
        ElseIf type = "STOCK FIFO SYSTEM (QUALITY+COLOR+SIZE)" Then
            DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK_FIFO_COLOR_SIZE", SqlPrams)
        ElseIf type = "LEDGER STOCK" Then
            DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK_PRINT_LEDGER", SqlPrams)
        ElseIf type = "PARTYWISE LEDGER STOCK" Then
            DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK_PRINT_LEDGER_PARTY", SqlPrams)
        Else
            ' Reached for any other type, including an empty string.
            DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK_PRINT", SqlPrams)
        End If

        ' DS is assigned on every branch before it is returned.
        Return DS
    End Function
    ''' <summary>
    ''' Calls GET_STOCK_PARAMETER_WISE whatever the value of type.
    ''' </summary>
    Public Shared Function GET_STOCK_PARAMETER_WISE(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal type As String) As DataSet
        ' Same four parameters as GET_STOCK_PRINT, with the session company.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                         New SqlParameter("@CompId", CommonDAL.Get_gCompId)}

        Dim DS As DataSet

        ' The type argument plays no part in this call.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_STOCK_PARAMETER_WISE", SqlPrams)

        Return DS
    End Function
    ''' <summary>
    ''' Company comes from the session. No year id is sent.
    ''' </summary>
    Public Shared Function GET_TRIAL_BAL_PRINT_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        ' partyField goes as @SearchParam, together with the session company.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                          New SqlParameter("@CompId", CommonDAL.Get_gCompId)}

        Dim DS As DataSet
        ' Returns every result set of GET_TRIAL_BAL_PRINT_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_TRIAL_BAL_PRINT_REPORT", SqlPrams)
        Return DS
    End Function
    Public Shared Function GET_LEDGER_INTEREST_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                          New SqlParameter("@CompId", CommonDAL.Get_gCompId)}

        Dim DS As DataSet
        ' Returns every result set of GET_LEDGER_INTEREST_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_LEDGER_INTEREST_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Same four parameters as GET_LEDGER_INTEREST_REPORT, sent to GET_CASHBANK_FLOW_REPORT.
    ''' </summary>
    Public Shared Function GET_CASHBANK_FLOW_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                          New SqlParameter("@CompId", CommonDAL.Get_gCompId)}

        Dim DS As DataSet
        ' Returns every result set from the cash and bank flow procedure.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_CASHBANK_FLOW_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' OnlySummary and MultyCompany default to the string "NO".
    ''' </summary>
    Public Shared Function GET_LEDGER_PRINT_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, Optional ByVal OnlySummary As String = "NO", Optional ByVal CompId As Integer = 0, Optional ByVal MultyCompany As String = "NO") As DataSet
        ' A CompId of 0 means the session company. IIf evaluates both branches, so Get_gCompId is
        ' read even when a CompId is passed.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@CompId", IIf(CompId = 0, CommonDAL.Get_gCompId, CompId)), New SqlParameter("@OnlySummary", OnlySummary), New SqlParameter("@MultyCompany", MultyCompany)}

        Dim DS As DataSet
        ' Example: called with only the three strings, @CompId gets the session company and
        ' @OnlySummary and @MultyCompany both get "NO". Called with CompId 7 and MultyCompany
        ' "YES", company 7 is sent.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_LEDGER_PRINT_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' No company or year id is sent. BROKARAGE goes as a Double.
    ''' </summary>
    Public Shared Function GET_BROKERAGE_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal BROKARAGE As Double) As DataSet
        ' BROKARAGE goes as float. The party filter keeps the name @partyField.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                         New SqlParameter("@BROKARAGE", BROKARAGE)}
        Dim DS As DataSet
        ' Returns every result set of GET_BROKERAGE_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BROKERAGE_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' No company or year id is sent. Only the party filter and the dates are passed.
    ''' </summary>
    Public Shared Function GET_COLLECTION_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        ' Three strings only; the procedure receives no session company.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE)}
        Dim DS As DataSet
        ' Returns every result set of GET_COLLECTION_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_COLLECTION_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' No company or year id is sent. Only the party filter and the dates are passed.
    ''' </summary>
    Public Shared Function GET_OUTSTANDING_DETAIL_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        ' Same three parameters as GET_COLLECTION_REPORT, sent to the outstanding-detail
        ' procedure.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE)}
        Dim DS As DataSet
        ' Returns every result set of GET_OUTSTANDING_DETAIL_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_OUTSTANDING_DETAIL_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Company comes from the session. RCVDATE and CDAYSCALCDATE go as strings like the other
    ''' dates.
    ''' </summary>
    Public Shared Function GET_OUTSTANDING_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal RCVDATE As String, ByVal RtnpartyField As String, ByVal LedgerField As String, ByVal chkOdaysOnchlnDate As Integer, ByVal Cdays As Integer, ByVal CDAYSCALCDATE As String) As DataSet
        ' Three separate filters go as strings: parties, return parties and ledgers.
        ' chkOdaysOnchlnDate and Cdays go as int.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                         New SqlParameter("@RtnpartyField", RtnpartyField),
                                         New SqlParameter("@LedgerField", LedgerField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                        New SqlParameter("@RcvDateField", RCVDATE),
                                        New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                                          New SqlParameter("@chkOdaysOnchlnDate", chkOdaysOnchlnDate),
                                          New SqlParameter("@Cdays", Cdays),
                                          New SqlParameter("@CDAYSCALCDATE", CDAYSCALCDATE)}
        Dim DS As DataSet
        ' Returns every result set of GET_OUTSTANDING_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_OUTSTANDING_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' No company id is sent. Cdays is a Double here but an Integer in GET_OUTSTANDING_REPORT.
    ''' </summary>
    Public Shared Function GET_CONSOLIDATED_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal Rtype As Integer, ByVal Cdays As Double) As DataSet
        ' The party filter goes as @SearchParam, Rtype as int and Cdays as float.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", partyField),
                                         New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                          New SqlParameter("@Rtype", Rtype),
                                           New SqlParameter("@Cdays", Cdays)}
        Dim DS As DataSet
        ' Returns every result set of GET_CONSOLIDATED_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_CONSOLIDATED_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' partyField and JvpartyField are sent separately, with the company taken from the session.
    ''' </summary>
    Public Shared Function GET_PARTYWISE_TDS_REPORT(ByVal partyField As String, ByVal JvpartyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal RType As String, PayRec As String) As DataTable
        ' RType and PayRec go as strings exactly as passed.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField), New SqlParameter("@JvpartyField", JvpartyField),
                                         New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE),
                                          New SqlParameter("@RType", RType),
                                          New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                                          New SqlParameter("@PayRec", PayRec)}
        Dim DT As DataTable
        ' Returns only the first table of GET_PARTYWISE_TDS_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_PARTYWISE_TDS_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Same as GET_PARTYWISE_TDS_REPORT without JvpartyField.
    ''' </summary>
    Public Shared Function GET_PARTYWISE_TCS_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal RType As String, PayRec As String) As DataTable
        ' Company is read from CommonDAL; the other five values come from the arguments.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField), New SqlParameter("@FromDateField", FROMDATE), New SqlParameter("@ToDateField", TODATE), New SqlParameter("@RType", RType), New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@PayRec", PayRec)}
        Dim DT As DataTable
        ' Returns only the first table of GET_PARTYWISE_TCS_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_PARTYWISE_TCS_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Sends quality and party filters plus the two dates, with no company or year id.
    ''' </summary>
    Public Shared Function GET_ACCOUNTBOOK_REPORT(ByVal QualityField As String, ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@QualityField", QualityField), New SqlParameter("@partyField", partyField),
                                         New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE)}
        Dim DS As DataSet
        ' Returns every result set of GET_ACCOUNTBOOK_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_ACCOUNTBOOK_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' RT defaults to 0 here but to 1 in GET_GSTR9_REPORT.
    ''' </summary>
    Public Shared Function GET_BILLWISEGSTDETAIL_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, Optional ByVal RT As Integer = 0) As DataSet
        ' RT is always sent, so omitting it passes 0 rather than leaving the procedure's own
        ' default.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                         New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@RT", RT)}
        Dim DS As DataSet
        ' Returns every result set of GET_BILLWISEGSTDETAIL_REPORT.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BILLWISEGSTDETAIL_REPORT", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' RT defaults to 1 here but to 0 in GET_BILLWISEGSTDETAIL_REPORT.
    ''' </summary>
    Public Shared Function GET_GSTR9_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, Optional ByVal RT As Integer = 1) As DataSet
        ' Omitting RT sends 1 to GET_GSTR9_REPORT.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                         New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@RT", RT)}
        Dim DS As DataSet
        ' Returns every result set of the GSTR-9 procedure.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR9_REPORT", SqlPrams)
        Return DS
    End Function

    ''' <summary>
    ''' Company comes from the session, and BookNo limits the report to one book.
    ''' </summary>
    Public Shared Function GET_BOOKDETAIL_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal RCVDATE As String, ByVal BookNo As Integer) As DataTable
        ' RCVDATE goes as a string under @RcvDateField; BookNo goes as int under @BookNo.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@RcvDateField", RCVDATE), New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@BookNo", BookNo)}
        Dim DT As DataTable
        ' Returns the first table of GET_BOOKDETAIL_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BOOKDETAIL_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    Public Shared Function GET_SHORTAGE_REPORT(ByVal partyField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal bookno As Integer) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@BOOKNO", bookno)}
        Dim DT As DataTable
        ' Returns the first table of GET_SHORTAGE_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_SHORTAGE_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    Public Shared Function GET_BILLWISESTOCK_REPORT(ByVal partyField As String, ByVal QualityField As String, ByVal FROMDATE As String, ByVal TODATE As String, ByVal bookno As Integer) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@partyField", partyField),
                                         New SqlParameter("@QualityField", QualityField),
                                        New SqlParameter("@FromDateField", FROMDATE),
                                        New SqlParameter("@ToDateField", TODATE), New SqlParameter("@CompId", CommonDAL.Get_gCompId), New SqlParameter("@BOOKNO", bookno)}
        Dim DT As DataTable
        ' Returns the first table of GET_BILLWISESTOCK_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_BILLWISESTOCK_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' CompId comes from the caller and no year is sent, so the range is only the two date strings.
    ''' </summary>
    Public Shared Function GET_GSTR1SUMMARY_REPORT(ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE)}
        Dim DT As DataTable
        ' Returns the first table of GET_GSTR1SUMMARY_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR1SUMMARY_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Same three parameters as GET_GSTR1SUMMARY_REPORT, sent to the GSTR-2 summary procedure.
    ''' </summary>
    Public Shared Function GET_GSTR2SUMMARY_REPORT(ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR2SUMMARY_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Adds ACCODE, sent as int, to narrow the GSTR-2 detail to one party.
    ''' </summary>
    Public Shared Function GET_GSTR2RECDETAIL_REPORT(ByVal ACCODE As Integer, ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@ACCODE", ACCODE),
                                        New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR2RECDETAIL_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Same three parameters as GET_GSTR2SUMMARY_REPORT, sent to GET_GSTR2RECSUMMARY_REPORT.
    ''' </summary>
    Public Shared Function GET_GSTR2RecSUMMARY_REPORT(ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR2RECSUMMARY_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' HSNNO defaults to an empty string.
    ''' </summary>
    Public Shared Function GET_GSTR1DETAIL_REPORT(ByVal Type As String, ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String, Optional ByVal HSNNO As String = "") As DataTable
        ' With HSNNO omitted, an empty string is sent, not NULL.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@Type", Type), New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE), New SqlParameter("@HSNNO", HSNNO)}
        Dim DT As DataTable
        ' Returns the first table of GET_GSTR1DETAIL_REPORT.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR1DETAIL_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' dtData goes whole as one parameter. CompId comes from the caller and no year id is sent.
    ''' </summary>
    Public Shared Function GET_GSTR2DETAIL_REPORT(ByVal CompId As Integer, ByVal FMonth As Integer, ByVal FYear As Integer, ByVal TMonth As Integer, ByVal TYear As Integer, ByVal dtData As DataTable, ByVal DiffAmt As Double,
                                                  datecmpr As Integer) As DataTable
        ' dtData goes as a table-valued parameter, so its columns must match the table type that
        ' GET_GSTR2DETAIL_REPORT declares for @dtData. DiffAmt goes as float and datecmpr as int.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@FMonth", FMonth), New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FYear", FYear), New SqlParameter("@TMonth", TMonth), New SqlParameter("@TYear", TYear),
                                          New SqlParameter("@dtData", dtData),
                                           New SqlParameter("@DiffAmt", DiffAmt), New SqlParameter("@datecmpr", datecmpr)}
        Dim DT As DataTable
        ' Returns only the first result table; any further result sets are dropped.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR2DETAIL_REPORT", SqlPrams).Tables(0)
        Return DT
    End Function

    Public Function M_GSTR2_MERGE(ByVal MU As String, ByVal VNO As Integer, ByVal Invoice_No As String, ByVal O_Invoice_No As String, ByVal GST_NO As String, ByVal O_GST_NO As String, ByVal Invoice_Date As String, ByVal O_Invoice_Date As String, ByVal TaxValue As Double, ByVal O_TaxValue As Double, ByVal SGST As Double, ByVal O_SGST As Double, ByVal CGST As Double, ByVal O_CGST As Double, ByVal IGST As Double, ByVal O_IGST As Double, ByVal CESS As Double, ByVal O_CESS As Double, ByVal VALUE As Double, ByVal O_VALUE As Double, ByVal MISMATCH As String) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' The login id comes from CommonDAL, not from an argument, so the merge is recorded
        ' against whoever is logged in.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@MU", MU),
                                           New SqlParameter("@VNO", VNO),
                                           New SqlParameter("@MERGEDBY", CommonDAL.Get_gLogId),
                                           New SqlParameter("@Invoice_No", Invoice_No),
                                           New SqlParameter("@O_Invoice_No", O_Invoice_No),
                                           New SqlParameter("@GST_NO", GST_NO),
                                           New SqlParameter("@O_GST_NO", O_GST_NO),
                                           New SqlParameter("@Invoice_Date", Invoice_Date),
                                           New SqlParameter("@O_Invoice_Date", O_Invoice_Date),
                                           New SqlParameter("@TaxValue", TaxValue),
                                           New SqlParameter("@O_TaxValue", O_TaxValue),
                                           New SqlParameter("@SGST", SGST),
                                           New SqlParameter("@O_SGST", O_SGST),
                                           New SqlParameter("@CGST", CGST),
                                           New SqlParameter("@O_CGST", O_CGST),
                                           New SqlParameter("@IGST", IGST),
                                           New SqlParameter("@O_IGST", O_IGST),
                                           New SqlParameter("@CESS", CESS),
                                           New SqlParameter("@O_CESS", O_CESS),
                                           New SqlParameter("@VALUE", VALUE),
                                           New SqlParameter("@O_VALUE", O_VALUE),
                                           New SqlParameter("@MISMATCH", MISMATCH),
                                           New SqlParameter("@CompID", CommonDAL.Get_gCompId),
                                           New SqlParameter("@YearId", CommonDAL.Get_gYearId),
                                           RetVal}

        ' All twenty-one arguments and three session values reach M_GSTR2_MERGE in one call.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_GSTR2_MERGE", SqlPrams)
        ' Returns the @RetVal of M_GSTR2_MERGE as Int64.
        Return Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' hsnwise goes as int. The whole DataSet returns, so every result set of GET_GSTR1_EXCEL
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function GET_GSTR1_EXCEL(ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String, ByVal hsnwise As Integer) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE), New SqlParameter("@hsnwise", hsnwise)}
        Dim DS As DataSet
        ' The DataSet keeps the result sets in the order the procedure emits them.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR1_EXCEL", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Calls GET_GSTR3B and, unlike GET_GSTR1_EXCEL and GET_GSTR2_EXCEL, also sends the session
    ''' year.
    ''' </summary>
    Public Shared Function GET_GSTR3B_EXCEL(ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        ' @YEARID is read from CommonDAL although CompId is an argument.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId), New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE)}
        Dim DS As DataSet
        ' The procedure is GET_GSTR3B; the method name adds _EXCEL.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR3B", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Same three parameters as GET_GSTR1_EXCEL without hsnwise.
    ''' </summary>
    Public Shared Function GET_GSTR2_EXCEL(ByVal CompId As Integer, ByVal FROMDATE As String, ByVal TODATE As String) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@COMPID", CompId),
                                        New SqlParameter("@FROMDATE", FROMDATE),
                                        New SqlParameter("@TODATE", TODATE)}
        Dim DS As DataSet
        ' Returns every result set of GET_GSTR2_EXCEL.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_GSTR2_EXCEL", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Calls M_Trans_GetReport with three strings and no session values.
    ''' </summary>
    Public Shared Function GetReport(ByVal SearchParam As String, ByVal RptType As String,
                                            ByVal RptType1 As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam),
                                        New SqlParameter("@RptType", RptType),
                                          New SqlParameter("@RptType1", RptType1)}
        Dim DT As DataTable
        ' Returns the first table only.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_GetReport", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Sends a book number and a caller-supplied company to M_Trans_Get_AgainstChln_MasterData; no
    ''' year id goes.
    ''' </summary>
    Public Shared Function M_Trans_Get_AgainstChln_MasterData(ByVal BOOKVNO As Integer, ByVal CompId As Integer) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@BOOKVNO", BOOKVNO),
                                        New SqlParameter("@CompId", CompId)}
        Dim DT As DataTable
        ' Returns the first table of the procedure's result.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Get_AgainstChln_MasterData", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' AGBVNO, BVNO and AGVNO default to 0 when omitted.
    ''' </summary>
    Public Shared Function Get_SUBDETAILSTOCK(ByVal QUALITYVNO As Integer, ByVal COLORVNO As Integer, ByVal BOOKTYPE As String, ByVal CompId As Integer, ByVal VNO As Integer, Optional ByVal AGBVNO As Integer = 0, Optional ByVal BVNO As Integer = 0, Optional ByVal AGVNO As Integer = 0) As DataTable
        ' Omitted optional values are sent as 0, not NULL, so the procedure sees 0 instead of its
        ' own defaults.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@QUALITYVNO", QUALITYVNO), New SqlParameter("@COLORVNO", COLORVNO), New SqlParameter("@BOOKTYPE", BOOKTYPE), New SqlParameter("@CompId", CompId), New SqlParameter("@VNO", VNO), New SqlParameter("@AGBVNO", AGBVNO), New SqlParameter("@BVNO", BVNO), New SqlParameter("@AGVNO", AGVNO)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_SUBDETAILSTOCK", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' Sends only quality and voucher numbers, both as int.
    ''' </summary>
    Public Shared Function Get_WeavingTakaStock(ByVal QUALITYVNO As Integer, ByVal VNO As Integer) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@QUALITYVNO", QUALITYVNO), New SqlParameter("@VNO", VNO)}
        Dim DT As DataTable
        ' Returns the first table of Get_WeavingTakaStock.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_WeavingTakaStock", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' All five values come from the arguments; CBOOKType goes as a string and the rest as int.
    ''' </summary>
    Public Shared Function M_Trans_Get_AgainstOrd_MasterData(ByVal BOOKVNO As Integer, ByVal CompId As Integer, ByVal ACCODE As Integer, ByVal VNO As Integer, ByVal CBOOKType As String) As DataTable
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@BOOKVNO", BOOKVNO),
                                        New SqlParameter("@CompId", CompId), New SqlParameter("@ACCODE", ACCODE), New SqlParameter("@VNO", VNO), New SqlParameter("@CBOOKType", CBOOKType)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Get_AgainstOrd_MasterData", SqlPrams).Tables(0)
        Return DT
    End Function
    ''' <summary>
    ''' Eight int values, all from the arguments, go to M_Trans_Get_AgainstBillNo, and every result
    ''' set comes back.
    ''' </summary>
    Public Shared Function M_Trans_Get_AgainstBillNo(ByVal BOOKVNO As Integer, ByVal CompId As Integer, ByVal partyId As Integer, ByVal D_VNO As Integer, ByVal Vno As Integer, ByVal CBOOKVNO As Integer, ByVal QUALVNO As Integer, ByVal COLOVNO As Integer) As DataSet
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@BOOKVNO", BOOKVNO), New SqlParameter("@CompId", CompId), New SqlParameter("@partyId", partyId), New SqlParameter("@D_VNO", D_VNO), New SqlParameter("@Vno", Vno), New SqlParameter("@CBOOKVNO", CBOOKVNO), New SqlParameter("@QUALVNO", QUALVNO), New SqlParameter("@COLOVNO", COLOVNO)}
        Dim DS As DataSet
        ' The whole DataSet is returned, not just its first table.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Get_AgainstBillNo", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Edate is a Date and goes as datetime, the only Date-typed argument in this class; the other
    ''' methods pass dates as strings.
    ''' </summary>
    Public Shared Function GetPartyIsBlocked(ByVal Edate As Date, ByVal Accode As Integer) As Boolean
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@Edate", Edate), New SqlParameter("@Accode", Accode)}
        ' ExecuteScalar yields Nothing when the procedure returns no row, and CBool(Nothing) is
        ' False, so a missing result reads as not blocked. A NULL in the first cell makes CBool
        ' throw InvalidCastException.
        Return CBool(SqlHelper.ExecuteScalar(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetPartyIsBlocked", SqlPrams))
    End Function
    Public Shared Function Get_agnstbIsChlnType(ByVal BOOKVNO As Integer) As String
        ' BOOKVNO is the only value sent; no session company or year goes.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@BOOKVNO", BOOKVNO)}
        ' With no row returned, CStr(Nothing) gives Nothing rather than "", so callers must handle
        ' both. A NULL in the first cell makes CStr throw InvalidCastException.
        Return CStr(SqlHelper.ExecuteScalar(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_agnstbIsChlnType", SqlPrams))
    End Function
    ''' <summary>
    ''' Calls M_Trans_Load with four strings and returns every result set it produces.
    ''' </summary>
    Public Shared Function TRANLOAD(ByVal GlballbookSettingMaster As String, ByVal dtmail As String, ByVal GlbBookDesign As String, ByVal dtlastrecord As String) As DataSet
        ' The four strings go as nvarchar exactly as passed.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@GlballbookSettingMaster", GlballbookSettingMaster), New SqlParameter("@dtmail", dtmail), New SqlParameter("@GlbBookDesign", GlbBookDesign), New SqlParameter("@dtlastrecord", dtlastrecord)}
        Dim DS As DataSet
        ' Every result set of M_Trans_Load comes back in one DataSet.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_Load", SqlPrams)
        Return DS
    End Function

    Public Shared Function GetBook_Setting(ByVal SearchParam As String) As DataTable
        ' Only the search text is sent to GetBook_Setting.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable
        ' Returns the first table of book settings.
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetBook_Setting", SqlPrams).Tables(0)
        Return DT
    End Function
    Public Shared Function GetBook_Design_Setting(ByVal SearchParam As String) As DataTable
        ' Same shape as GetBook_Setting, but runs GetBook_Design_Setting.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable
        DT = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetBook_Design_Setting", SqlPrams).Tables(0)
        Return DT
    End Function

    ''' <summary>
    ''' Calls M_Trans_GetDataMasterDetail with separate search texts for master and detail.
    ''' </summary>
    Public Shared Function GetFillData(ByVal SearchParam As String, ByVal SearchParamDtl As String) As DataSet
        ' Master and detail searches travel in one call, so both are answered from the same
        ' request.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam), New SqlParameter("@SearchParamDtl", SearchParamDtl)}

        Dim DS As DataSet
        ' Returns every result set of M_Trans_GetDataMasterDetail.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Trans_GetDataMasterDetail", SqlPrams)
        Return DS
    End Function

    Public Shared Function GetVoucherDetail(ByVal VNO As Integer, ByVal TL As String) As DataSet
        ' VNO goes as int and TL as a string; no session values are added.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@VNO", VNO), New SqlParameter("@TL", TL)}
        Dim DS As DataSet
        ' Returns every result set of GetVoucherDetail.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetVoucherDetail", SqlPrams)
        Return DS
    End Function

    Public Shared Function GetTransactionPrint(ByVal SearchParam As String) As DataSet

        ' The session login goes as @USERID alongside the search text.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam), New SqlParameter("@USERID", CommonDAL.Get_gLogId)}
        Dim DS As DataSet
        ' Returns every result set of GetTransactionPrint.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetTransactionPrint", SqlPrams)
        Return DS
    End Function
    Public Shared Function GetEvelopPrint(ByVal CompStr As String, ByVal PartyStr As String) As DataSet
        ' CompStr and PartyStr go as strings; the company is not read from the session.
        Dim SqlPrams() As SqlParameter = {New SqlParameter("@CompStr", CompStr), New SqlParameter("@PartyStr", PartyStr)}
        Dim DS As DataSet
        ' Returns every result set of GetEvelopPrint.
        DS = SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "GetEvelopPrint", SqlPrams)
        Return DS
    End Function
    ''' <summary>
    ''' Calls Update_ModifyRegister with the detail table and the session company only.
    ''' </summary>
    Public Function UpdateModifyRegister(ByVal objPro As Model.M_Trans_Model) As Int64
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' The detail table goes as a table-valued parameter, so its columns must match the table
        ' type that Update_ModifyRegister declares.
        Dim SqlPrams As SqlParameter() = {New SqlParameter("@Dt_Detail", objPro._Dt_Detail), New SqlParameter("@CompId", CommonDAL.Get_gCompId), RetVal}

        ' Returns Update_ModifyRegister's @RetVal widened to Int64.
        SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Update_ModifyRegister", SqlPrams)
        Return Convert.ToInt64(RetVal.Value)
    End Function
End Class
