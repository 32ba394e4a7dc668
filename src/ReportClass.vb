Option Strict On
Imports DAL.SqlHelper

''' <summary>
''' Each member wraps one stored procedure. It builds named parameters from its arguments, runs
''' the procedure, and returns either the whole DataSet or only its first table. Nothing is
''' checked or converted here, so empty strings, default dates and zero ids reach the procedure
''' unchanged.
''' </summary>
Public Class ReportClass

    ''' <summary>
    ''' Branch and group ids travel as strings. Any format the procedure expects for them, such
    ''' as a single id or a list, has to come from the caller.
    ''' </summary>
    Public Shared Function Get_AccountLedgerSummaryReport(Branch_Id As String, Group_Id As String, From_Date As Date, To_Date As Date) As DataSet
        ' A Date left at its default value (year 1) is below the earliest value SQL DateTime can
        ' hold, which is in 1753. Sending such a From_Date or To_Date therefore fails with an
        ' overflow error on the client side, and the procedure is never run. The same limit
        ' applies to every Date argument in this class.
        Try

            ' Parameters bind to the procedure by name, so each name must match the
            ' procedure's declaration, and the order in the array does not matter. The SQL
            ' type is inferred from each value's .NET type, so the Date arguments are sent as
            ' DateTime.
            Dim params As SqlClient.SqlParameter() = New SqlClient.SqlParameter() _
                {
                    New SqlClient.SqlParameter("@BRANCH_ID", Branch_Id),
                    New SqlClient.SqlParameter("@GROUP_ID", Group_Id),
                    New SqlClient.SqlParameter("@FROM_DATE", From_Date),
                    New SqlClient.SqlParameter("@TO_DATE", To_Date)
                }

            ' GetConnection is written here without parentheses. In Visual Basic that is still a
            ' call, so the helper is asked for a connection each time this method runs. The
            ' DataSet is returned exactly as ExecuteDataset built it, and no table is picked,
            ' renamed or reshaped here.
            Dim ds As DataSet = ExecuteDataset(GetConnection, CommandType.StoredProcedure, "Get_AccountLedgerSummaryReport", params)
            Return ds

        Catch ex As Exception
            ' Throw with no argument rethrows the same exception with its original stack
            ' trace. Callers see the same failure they would see without the Try block.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This method takes one ledger by its integer id, sent as int, together with a date range, and
    ''' returns the whole DataSet. Get_LedgerMonthlySummary and Get_LedgerMonthlyDetail send the
    ''' same three parameter names to other procedures.
    ''' </summary>
    Public Shared Function Get_AccountLedgerReport(Ledger_Id As Integer, From_Date As Date, To_Date As Date) As DataSet
        Try

            ' Each Date carries its time of day, and that time is sent too. A To_Date taken from
            ' the current clock rather than set to midnight reaches the procedure with hours and
            ' minutes in it. Whether that cuts off part of the last day is decided by the
            ' procedure.
            Dim params As SqlClient.SqlParameter() = New SqlClient.SqlParameter() _
                {
                    New SqlClient.SqlParameter("@Ledger_Id", Ledger_Id),
                    New SqlClient.SqlParameter("@From_Date", From_Date),
                    New SqlClient.SqlParameter("@To_Date", To_Date)
                }

            Dim ds As DataSet = ExecuteDataset(GetConnection, CommandType.StoredProcedure, "Get_AccountLedgerReport", params)
            Return ds

        Catch ex As Exception
            ' This Catch has the same pass-through form as the one in the summary method above.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the first result set is returned; any further sets the procedure produces are
    ''' dropped.
    ''' </summary>
    Public Shared Function Get_DailyAssortInOutCts(FromDate As Date, ToDate As Date) As DataTable

        ' The names here are @FromDate and @ToDate, with no underscore, unlike the @From_Date form
        ' most other methods use. Binding is by name, so this spelling has to match this
        ' procedure's declaration and cannot be copied from the other methods.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@FromDate", FromDate),
                                                  New SqlClient.SqlParameter("@ToDate", ToDate)
                                                 }

        ' If the procedure returns no result set, Tables(0) throws instead of yielding an
        ' empty table.
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_DailyAssortInOutCts", params).Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' Branch_Id is a string here but an Integer in the graph calls. This procedure receives
    ''' nvarchar, and the graph procedures receive int.
    ''' </summary>
    Public Shared Function Get_StockDashboardData(Branch_Id As String) As DataSet
        ' A branch held as a number, for example 12, has to be turned into the text "12" by the
        ' caller. This method only wraps the string, and Option Strict On rejects an implicit
        ' conversion from Integer at the call site.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                 }

        ' This method has no Try block. The effect on errors is still the same as in the first two
        ' methods: any exception from GetConnection or ExecuteDataset goes straight to the caller.
        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_StockDashboardData", params)

        Return ds
    End Function

    ''' <summary>
    ''' The procedure name is spelled differently from this method. Trace calls by the string
    ''' below, not by the method name.
    ''' </summary>
    Public Shared Function Get_StockSUmmaryDashboardData(Branch_Id As String) As DataSet
        ' This call has the same single nvarchar parameter as the stock dashboard call; only the
        ' procedure name differs.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_StockSummaryDashboardData", params)

        Return ds
    End Function

    ''' <summary>
    ''' No date is passed, only the branch as nvarchar, so whatever period the figures cover is
    ''' settled inside the procedure. Every result set it produces comes back in the DataSet.
    ''' </summary>
    Public Shared Function Get_SaleYTDData(Branch_Id As String) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_SaleYTDData", params)

        Return ds
    End Function

    ''' <summary>
    ''' Type is passed through unchecked, so the procedure alone decides which values it
    ''' accepts.
    ''' </summary>
    Public Shared Function Get_StockDashboardGraphData(Branch_Id As Integer, Type As String) As DataSet

        ' Because Branch_Id is Integer here, a caller holding the branch as text must convert it
        ' first, for example "4" to 4. The dashboard-data call takes the same branch as a String,
        ' and Option Strict On stops either form being passed to the other method without an
        ' explicit conversion.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@Type", Type)
                                                 }

        ' The whole DataSet is returned, so the caller picks out whichever tables the procedure
        ' emits for the given Type.
        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_StockDashboardGraphData", params)

        Return ds
    End Function

    ''' <summary>
    ''' The whole DataSet is returned, so a caller can bind each result set of the report
    ''' separately.
    ''' </summary>
    Public Shared Function Get_RoughPurchase_Report(Rough_Purchase_Id As Integer) As DataSet
        ' Rough_Purchase_Id is sent as int. An id of 0, or one that matches no purchase, still
        ' runs the procedure, and what comes back then depends entirely on it.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Rough_Purchase_Id", Rough_Purchase_Id)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_RoughPurchase_Report", params)

        Return ds
    End Function

    ''' <summary>
    ''' This report is keyed by an issue detail id, not by a purchase id, even though its name
    ''' groups it with the rough purchase reports.
    ''' </summary>
    Public Shared Function Get_RoughPurchase_MfgIssueReport(IssueDetail_Id As Integer) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@IssueDetail_Id", IssueDetail_Id)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_RoughPurchase_MfgIssueReport", params)

        Return ds
    End Function

    ''' <summary>
    ''' Its signature is the same as Get_RoughPurchase_Report, with one int id, but it runs a
    ''' separate procedure. Swapping the two calls would still compile, yet it would return a
    ''' different report.
    ''' </summary>
    Public Shared Function Get_RoughPurchase_WithSubReport(Rough_Purchase_Id As Integer) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Rough_Purchase_Id", Rough_Purchase_Id)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_RoughPurchase_WithSubReport", params)

        Return ds
    End Function
    ''' <summary>
    ''' If one of the string filters is Nothing, the parameter's Value stays null. ADO.NET
    ''' treats that as not supplied, so the procedure either uses its default or fails if it has
    ''' none. An empty string, by contrast, is sent as an empty nvarchar.
    ''' </summary>
    Public Shared Function Get_BranchWise_Stock_InOut_GetSummary(Branch_Id As Integer, From_Date As Date, To_Date As Date, Is_MixStock As Boolean, Shape_Id As String, Clarity_Id As String, Size_Id As String) As DataTable

        ' Is_MixStock is inferred as bit, so True is sent as 1 and False as 0. The three Id
        ' filters are strings. Whether one holds a single id or a list, it must already be in the
        ' form the procedure parses.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date),
                                                  New SqlClient.SqlParameter("@Is_MixStock", Is_MixStock),
                                                  New SqlClient.SqlParameter("@Shape_Id", Shape_Id),
                                                  New SqlClient.SqlParameter("@Clarity_Id", Clarity_Id),
                                                  New SqlClient.SqlParameter("@Size_Id", Size_Id)
                                                 }

        ' The procedure name has no Get_ prefix, unlike the method.
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "BranchWise_Stock_InOut_GetSummary", params).Tables(0)

        Return dt
    End Function
    ''' <summary>
    ''' This takes the same filters as the summary call, plus Type and Generate_Date.
    ''' </summary>
    Public Shared Function Get_BranchWise_Stock_InOut_GetDetail(Branch_Id As Integer, Type As String, From_Date As Date, To_Date As Date, Generate_Date As Date, Is_MixStock As Boolean, Shape_Id As String, Clarity_Id As String, Size_Id As String) As DataTable

        ' Generate_Date is a full Date and falls under the same DateTime range as the others.
        ' Leaving it at its default fails just as a default From_Date would, even though the
        ' summary call has no such argument.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@Type", Type),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date),
                                                  New SqlClient.SqlParameter("@Generate_Date", Generate_Date),
                                                  New SqlClient.SqlParameter("@Is_MixStock", Is_MixStock),
                                                  New SqlClient.SqlParameter("@Shape_Id", Shape_Id),
                                                  New SqlClient.SqlParameter("@Clarity_Id", Clarity_Id),
                                                  New SqlClient.SqlParameter("@Size_Id", Size_Id)
                                                 }

        ' As with the summary call, the procedure name lacks the method's Get_ prefix, and only
        ' the first result set is returned.
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "BranchWise_Stock_InOut_GetDetail", params).Tables(0)

        Return dt
    End Function
    ''' <summary>
    ''' This takes the same seven inputs, with the same parameter names, as the stock in/out summary
    ''' call, but it runs a different procedure. Both return only the first table.
    ''' </summary>
    Public Shared Function Get_BranchWise_DiamondSummary(Branch_Id As Integer, From_Date As Date, To_Date As Date, Is_MixStock As Boolean, Shape_Id As String, Clarity_Id As String, Size_Id As String) As DataTable

        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date),
                                                  New SqlClient.SqlParameter("@Is_MixStock", Is_MixStock),
                                                  New SqlClient.SqlParameter("@Shape_Id", Shape_Id),
                                                  New SqlClient.SqlParameter("@Clarity_Id", Clarity_Id),
                                                  New SqlClient.SqlParameter("@Size_Id", Size_Id)
                                                 }

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_BranchWise_DiamondSummary", params).Tables(0)

        Return dt
    End Function
    ''' <summary>
    ''' Unlike the summary, this takes From_Date but no To_Date, so the procedure receives a single
    ''' date rather than a range. Any end of period is worked out on the server.
    ''' </summary>
    Public Shared Function Get_BranchWise_DiamondDetail(Branch_Id As Integer, From_Date As Date, Is_MixStock As Boolean, Shape_Id As String, Clarity_Id As String, Size_Id As String) As DataTable

        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@Is_MixStock", Is_MixStock),
                                                  New SqlClient.SqlParameter("@Shape_Id", Shape_Id),
                                                  New SqlClient.SqlParameter("@Clarity_Id", Clarity_Id),
                                                  New SqlClient.SqlParameter("@Size_Id", Size_Id)
                                                 }

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_BranchWise_DiamondDetail", params).Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' This has the same shape as Get_StockDashboardData: one nvarchar branch id, with the whole
    ''' DataSet returned.
    ''' </summary>
    Public Shared Function Get_RoughStockDashboardData(Branch_Id As String) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_RoughStockDashboardData", params)

        Return ds
    End Function

    ''' <summary>
    ''' This pairs with Get_RoughStockDashboardData the way the stock graph call pairs with
    ''' Get_StockDashboardData. The branch id is int here and nvarchar there, so callers must keep
    ''' both forms at hand.
    ''' </summary>
    Public Shared Function Get_RoughStockDashboardGraphData(Branch_Id As Integer, Type As String) As DataSet

        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@Type", Type)
                                                }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_RoughStockDashboardGraphData", params)

        Return ds
    End Function

    ''' <summary>
    ''' Due_Date is the only date sent, so the cut-off is the caller's choice. If the current clock
    ''' time is passed, its hours and minutes travel with it.
    ''' </summary>
    Public Shared Function Get_PaymentInfoDashboardData(Branch_Id As String, Due_Date As Date) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@Due_Date", Due_Date)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_PaymentInfoDashboardData", params)

        Return ds
    End Function
    ''' <summary>
    ''' This runs Get_PurchasePartyInterestReport, whose name differs from this method's.
    ''' </summary>
    Public Shared Function Get_PartyInterestReport(Voucher_Type As String, Branch_Id As String) As DataSet
        ' Voucher_Type comes first and Branch_Id second, the reverse of most calls in this class.
        ' That has no effect, because each value binds by its parameter name.
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Voucher_Type", Voucher_Type),
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_PurchasePartyInterestReport", params)

        Return ds
    End Function

    ''' <summary>
    ''' This sends the same three parameters as Get_AccountLedgerReport and Get_LedgerMonthlyDetail.
    ''' It returns the whole DataSet, while the monthly detail call keeps only the first table.
    ''' </summary>
    Public Shared Function Get_LedgerMonthlySummary(Ledger_Id As Integer, From_Date As Date, To_Date As Date) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Ledger_Id", Ledger_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_LedgerMonthlySummary", params)

        Return ds
    End Function
    Public Shared Function Get_LedgerMonthlyDetail(Ledger_Id As Integer, From_Date As Date, To_Date As Date) As DataTable

        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Ledger_Id", Ledger_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date)
                                                 }

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_LedgerMonthlyDetail", params).Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' Branch_Id is a string here, but the party-wise variant below takes an Integer. A caller
    ''' using both must pass the same branch in two forms.
    ''' </summary>
    Public Shared Function Get_SalesInfoDashboardData(Branch_Id As String, From_Date As Date, To_Date As Date) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_SalesInfoDashboardData", params)

        Return ds
    End Function

    ''' <summary>
    ''' PartyId is added to the branch and date range of the sales-info call. It is sent as int, and
    ''' a value of 0 goes out as 0 rather than being left out, so whatever 0 means is up to the
    ''' procedure.
    ''' </summary>
    Public Shared Function Get_PartyWiseSalesInfoDashboardData(Branch_Id As Integer, From_Date As Date, To_Date As Date, PartyId As Integer) As DataSet
        Dim params() As SqlClient.SqlParameter = {
                                                  New SqlClient.SqlParameter("@Branch_Id", Branch_Id),
                                                  New SqlClient.SqlParameter("@From_Date", From_Date),
                                                  New SqlClient.SqlParameter("@To_Date", To_Date),
                                                  New SqlClient.SqlParameter("@PartyId", PartyId)
                                                 }

        Dim ds As DataSet = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_PartyWiseSalesInfoDashboardData", params)

        Return ds
    End Function

    ''' <summary>
    ''' Both ids are strings and only the first table is returned. No date is sent, so any period
    ''' the balances cover is decided by the procedure alone.
    ''' </summary>
    Public Shared Function Get_LedgerSummaryBalance(Group_Id As String, Branch_Id As String) As DataTable
        Dim params() As SqlClient.SqlParameter = {
                                                   New SqlClient.SqlParameter("@Group_Id", Group_Id),
                                                   New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                 }

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_LedgerSummaryBalance", params).Tables(0)

        Return dt
    End Function


    ''' <summary>
    ''' Here the branch id comes last, after the two dates. Both dates are Date, so a call that
    ''' passes To_Date before From_Date still compiles and sends a reversed range.
    ''' </summary>
    Public Shared Function Get_CashBankSummary(From_Date As Date, To_Date As Date, Branch_Id As String) As DataTable
        Dim params() As SqlClient.SqlParameter = {
                                                   New SqlClient.SqlParameter("@From_Date", From_Date),
                                                   New SqlClient.SqlParameter("@To_Date", To_Date),
                                                   New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
                                                 }

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_CashBankSummary", params).Tables(0)

        Return dt
    End Function
    ''' <summary>
    ''' This pairs with Get_CashBankSummary. The summary is filtered by branch, while this call
    ''' takes one ledger by int id with the same kind of date range, and it returns only the first
    ''' table.
    ''' </summary>
    Public Shared Function Get_CashBankDetail(Ledger_Id As Integer, From_Date As Date, To_Date As Date) As DataTable

        Dim params() As SqlClient.SqlParameter = {
                                                   New SqlClient.SqlParameter("@Ledger_Id", Ledger_Id),
                                                   New SqlClient.SqlParameter("@From_Date", From_Date),
                                                   New SqlClient.SqlParameter("@To_Date", To_Date)
                                                }

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_CashBankDetail", params).Tables(0)

        Return dt
    End Function

    ''' <summary>
    ''' The dates arrive as strings, so SQL Server converts them itself. How an ambiguous
    ''' day/month string is read depends on the session's date settings. A string that cannot be
    ''' converted fails inside the procedure, not here.
    ''' </summary>
    Public Shared Function Get_PolishAssortmentLotDetail(From_Date As String, To_Date As String, GblBranch As String) As DataTable
        Dim dt As DataTable
        Dim params() As SqlClient.SqlParameter = {
                                                    New SqlClient.SqlParameter("@FROM_DATE", From_Date),
                                                    New SqlClient.SqlParameter("@TO_DATE", To_Date),
                                                    New SqlClient.SqlParameter("@BRANCH_ID", GblBranch)
                                                    }
        ' ExecuteDataset and GetConnection are used here by their short names. Through the Imports
        ' line they resolve to the same DAL.SqlHelper members that the fully qualified calls above
        ' use.
        dt = ExecuteDataset(GetConnection, CommandType.StoredProcedure, "Polish_Assortment_GetLotDetail", params).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Currency_Rate and Display_Convert_By are Double and are sent as float. A value such as 83.25
    ''' arrives as the nearest binary double, so any rounding is left to the procedure.
    ''' </summary>
    Public Shared Function Get_PolishAssortmentData(StrLot As String, Currency_Rate As Double, Display_Convert_By As Double) As DataSet
        Dim ds As DataSet
        Dim params() As SqlClient.SqlParameter = { _
        New SqlClient.SqlParameter("@LOT_ID", StrLot), _
        New SqlClient.SqlParameter("@CURRENCY_RATE", Currency_Rate), _
        New SqlClient.SqlParameter("@DISPLAY_BY", Display_Convert_By)
        }
        ' StrLot is sent as nvarchar under the name @LOT_ID. Whatever lot format the procedure
        ' parses must already be present in the string, because nothing here splits or checks it.
        ds = ExecuteDataset(GetConnection, CommandType.StoredProcedure, "POLISH_ASSORTMENT_GETDATA", params)
        Return ds
    End Function

    ''' <summary>
    ''' The dates are strings, so the same server-side conversion described for the lot detail
    ''' call applies here.
    ''' </summary>
    Public Shared Function Get_BrokerPaymentReport(From_Date As String, To_Date As String, GblBroker As String, GblBranch As String) As DataTable
        Dim dt As DataTable
        Dim params() As SqlClient.SqlParameter = { _
                                New SqlClient.SqlParameter("@FROM_DATE", From_Date), _
                                New SqlClient.SqlParameter("@TO_DATE", To_Date), _
                                New SqlClient.SqlParameter("@BROKER_ID", GblBroker), _
                                New SqlClient.SqlParameter("@BRANCH_ID", GblBranch)
                            }
        ' The broker and branch ids are sent as nvarchar next to the string dates. All four values
        ' are converted, if at all, by SQL Server, and only the first result set is kept.
        dt = ExecuteDataset(GetConnection, CommandType.StoredProcedure, "BROKER_PAYMENT_REPORT", params).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' This looks up by ledger name rather than id, and it runs Get_AccountLedgerDetail, not a
    ''' procedure named after this method.
    ''' </summary>
    Public Shared Function Get_AccountLedgerOpening(Ledger_Name As String, Type As String, From_Date As Date, To_Date As Date) As DataSet
        ' Type is sent with the ledger name, and as with the graph calls, the procedure alone
        ' decides which values of it are accepted.
        Try

            Dim params As SqlClient.SqlParameter() = New SqlClient.SqlParameter() _
                {
                    New SqlClient.SqlParameter("@Ledger_Name", Ledger_Name),
                    New SqlClient.SqlParameter("@Type", Type),
                    New SqlClient.SqlParameter("@From_Date", From_Date),
                    New SqlClient.SqlParameter("@To_Date", To_Date)
                }

            ' The whole DataSet is returned, so the caller gets every result set the detail
            ' procedure produces for this name, type and range.
            Dim ds As DataSet = ExecuteDataset(GetConnection, CommandType.StoredProcedure, "Get_AccountLedgerDetail", params)
            Return ds

        Catch ex As Exception
            ' This rethrows in the same way as the first method's Catch.
            Throw
        End Try
    End Function

End Class
