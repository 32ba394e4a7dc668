''' <summary>
''' Tests Acc_Ledger_Master against the database in company 6011. Ledgers are inserted from models
''' built by Model, while sale bills and receipts are written straight with SQL through Entry.
''' Balances, lists, merges and deletes are then read back and checked. Tag is appended to every
''' account name, so name filters match only this test's ledgers and counts can be exact. The
''' constructor sets CommonDAL's shared company, year and log ids, and some tests switch gCompId to
''' 6012 to see how each call treats another company's rows.
''' </summary>
Public Class LedgerTests
    ''' <summary>
    ''' Ten hex characters of a new GUID, appended to each account name.
    ''' </summary>
    Private ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub New()
        ' xUnit creates a new instance for each test, so every test starts in company 6011 even
        ' after an earlier test switched gCompId.
        CommonDAL.gCompId = 6011 : CommonDAL.gYearId = 1 : CommonDAL.gLogId = 1
    End Sub

    ''' <summary>
    ''' Values come in threes (bill number, date, amount), one row per three. With no arguments the
    ''' table has its columns but no rows. A count that is not a multiple of three throws on r(i +
    ''' 1) or r(i + 2).
    ''' </summary>
    Private Shared Function Bills(ParamArray r() As Object) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("BILLNO") : dt.Columns.Add("BILLDATE", GetType(Date)) : dt.Columns.Add("AMOUNT", GetType(Decimal))
        For i As Integer = 0 To r.Length - 1 Step 3
            dt.Rows.Add(r(i), r(i + 1), r(i + 2))
        Next
        Return dt
    End Function

    ''' <summary>
    ''' The name gets Tag appended. The opening bill lines default to an empty table, so Insert
    ''' always gets a detail table.
    ''' </summary>
    Private Function Model(name As String, Optional op As Decimal = 0, Optional drCr As String = "Dr", Optional inAll As Boolean = False) As Acc_Ledger_Master_Model
        Return New Acc_Ledger_Master_Model With {.Account_Name = name & Tag, .Op_Balance = op, .DrCr = drCr, .OpBalDate = #4/1/2024#,
            .AccLockDate = #4/1/2024#, .Active = True, .InAllFirm = inAll, ._Dt_Detail = Bills()}
    End Function

    Private Function NewLedger(name As String, Optional op As Decimal = 0, Optional drCr As String = "Dr", Optional inAll As Boolean = False) As Integer
        Return CInt(New Acc_Ledger_Master().Insert(Model(name, op, drCr, inAll)))
    End Function

    ' An entry written with SQL until the transaction calls come: a sale bill of the party (in a SALE book), or a voucher.
    Private Shared Sub Entry(sql As String, comp As Integer, acc As Integer, amt As Decimal)
        ' Every statement receives the same three parameters: @c fills COMPCODE, @a the account
        ' and @m the amount.
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, sql, New SqlParameter("@c", comp), New SqlParameter("@a", acc), New SqlParameter("@m", amt))
    End Sub
    ''' <summary>
    ''' The SALE book row is inserted first, so LAST_INSERT_ID() gives its id as BOOKVNO. The party
    ''' is also written as BROKACCODE1.
    ''' </summary>
    Private Const Sale As String = "INSERT INTO Book_Setting (Book_Type) VALUES ('SALE'); INSERT INTO M_Trans (BOOKVNO, ACCODE, BROKACCODE1, NETAMT, COMPCODE, YEARID) VALUES (LAST_INSERT_ID(), @a, @a, @m, @c, 1)"
    Private Const Receipt As String = "INSERT INTO M_Ledger (PayRecType, ACCODE, CashBankCode, AMOUNT, COMPCODE, YEARID) VALUES ('R', @a, 0, @m, @c, 1)"

    Private Shared Function Balance(acc As Integer) As Decimal
        Return CDec(Acc_Ledger_Master.GetAccBalance(acc).Rows(0)("Balance"))
    End Function

    <Fact>
    Public Sub InsertUpdateAndOpeningKeepTheBillLinesAndBalance()
        Dim m As Acc_Ledger_Master_Model = Model("A", 100D)
        m._Dt_Detail = Bills("B1", #3/1/2024#, 60D, "B2", #3/5/2024#, 40D)
        Dim id As Integer = CInt(New Acc_Ledger_Master().Insert(m))
        ' The two opening bills B1 and B2 are stored as the ledger's opening detail.
        Assert.Equal(2, Acc_Ledger_Master.GET_Opening_Balance_Detail(id.ToString()).Rows.Count)
        m.Account_id = id : m.Account_Name = "Z" & Tag : m._Dt_Detail = Bills("B3", #3/9/2024#, 25D)
        ' Update returns the ledger's id and replaces the bill lines rather than adding to them,
        ' so only B3 remains.
        Assert.Equal(id, CInt(New Acc_Ledger_Master().Update(m)))
        Dim lines As DataTable = Acc_Ledger_Master.GET_Opening_Balance_Detail(id.ToString())
        Assert.Equal("B3", lines.Rows(0)("BILLNO"))
        Assert.Equal(1, lines.Rows.Count)
        Dim o As New Acc_Ledger_Master_Model With {.Account_id = id, .Op_Balance = 30, .DrCr = "Cr", .OpBalDate = #4/1/2024#, ._Dt_Detail = Bills()}
        ' UpdateOpening with an empty bill table clears the opening lines.
        Assert.Equal(id, CInt(New Acc_Ledger_Master().UpdateOpening(o)))
        Assert.Equal(0, Acc_Ledger_Master.GET_Opening_Balance_Detail(id.ToString()).Rows.Count)
        Entry(Sale, 6011, id, 500D) : Entry(Receipt, 6011, id, 200D) : Entry(Sale, 6012, id, 1000D)
        ' An opening of 30 Cr is read back as -30.
        Assert.Equal(-30D, CDec(Acc_Ledger_Master.GetAccBalance(id).Rows(0)("Opening")))
        ' -30 + 500 sale - 200 receipt = 270. The 1000 sale in company 6012 is not counted,
        ' because gCompId is 6011.
        Assert.Equal(270D, Balance(id))
    End Sub

    <Fact>
    Public Sub MultyInsertAddsEveryRowAndDeleteRemovesOne()
        Dim dt As New DataTable()
        For Each c As String In {"Account_Name", "Group_Id", "Address1", "GST_TIN_NO", "Mobile_No", "Op_Balance", "DrCr"}
            dt.Columns.Add(c)
        Next
        dt.Rows.Add("M" & Tag, 0, "", "", "", 5, "Dr") : dt.Rows.Add("N" & Tag, 0, "", "", "", 0, "Cr")
        ' MultyLedgerInsert returns a Long count of the rows inserted, here both rows of dt.
        Assert.Equal(2L, New Acc_Ledger_Master().MultyLedgerInsert(New Acc_Ledger_Master_Model With {.Account_Type = 1, ._Dt_Detail = dt}))
        Dim id As Integer = CInt(Acc_Ledger_Master.GetDataTable("acc.Account_Name='M" & Tag & "'").Rows(0)("Account_id"))
        ' Delete returns the number of rows removed: 1 the first time, 0 once the ledger is gone.
        Assert.Equal(1, Acc_Ledger_Master.Delete(id))
        Assert.Equal(0, Acc_Ledger_Master.Delete(id))
        Assert.Equal(0, Acc_Ledger_Master.GetDataTable("acc.Account_Name='M" & Tag & "'").Rows.Count)
    End Sub

    <Fact>
    Public Sub MergeLeavesNoEntryOnTheRemovedLedger()
        Dim gone As Integer = NewLedger("G", 100D), kept As Integer = NewLedger("K", 30D, "Cr")
        Entry(Sale, 6011, gone, 500D) : Entry(Receipt, 6011, gone, 200D)
        ' gone is 100 + 500 - 200 = 400 and kept is -30, so total is 370.
        Dim total As Decimal = Balance(gone) + Balance(kept)
        Assert.Equal(1, Acc_Ledger_Master.Acc_Ledger_Master_MERGE(gone, kept))
        Dim p As New SqlParameter("@a", gone)
        ' Adds up the rows that still name gone: in M_Trans as party or broker, in M_Ledger, and
        ' in the ledger table itself. COUNT(*) comes back as a Long, hence 0L.
        Assert.Equal(0L, CommonTests.Query("SELECT (SELECT COUNT(*) FROM M_Trans WHERE @a IN (ACCODE, BROKACCODE1)) + (SELECT COUNT(*) FROM M_Ledger WHERE ACCODE=@a) + (SELECT COUNT(*) FROM Acc_Ledger_Master WHERE Account_id=@a)", p).Rows(0)(0))
        Assert.Equal(total, Balance(kept))
    End Sub

    <Fact>
    Public Sub UnusedListAndOtherCompanyUseSeeAnEntry()
        Dim id As Integer = NewLedger("U", inAll:=True)
        ' A ledger with no entries shows in the unused list. ACC_USEIN_OTHER_COMPANY gives 0 for
        ' it.
        Assert.Equal(1, Acc_Ledger_Master.GetUnUsedDataTable().Select("Account_id=" & id).Length)
        Assert.Equal(0, Acc_Ledger_Master.ACC_USEIN_OTHER_COMPANY(id))
        Entry(Receipt, 6012, id, 1D)
        Assert.Equal(0, Acc_Ledger_Master.GetUnUsedDataTable().Select("Account_id=" & id).Length)
        ' The receipt in company 6012 takes the ledger off the unused list and counts as use in
        ' another company while gCompId is 6011. From 6012 itself the count is 0.
        Assert.Equal(1, Acc_Ledger_Master.ACC_USEIN_OTHER_COMPANY(id))
        CommonDAL.gCompId = 6012
        Assert.Equal(0, Acc_Ledger_Master.ACC_USEIN_OTHER_COMPANY(id))
    End Sub

    <Fact>
    Public Sub ListsKeepLedgersOfAnotherCompanyApart()
        Dim mine As Integer = NewLedger("X"), anyFirm As Integer = NewLedger("S", inAll:=True)
        CommonDAL.gCompId = 6012
        ' Y and W are created while gCompId is 6012, so they belong to that company. Only mine and
        ' anyFirm belong to 6011.
        Dim other As Integer = NewLedger("Y")
        Dim m As Acc_Ledger_Master_Model = Model("W") : m._Dt_Detail = Bills("W1", #3/1/2024#, 9D)
        Call New Acc_Ledger_Master().Insert(m)
        CommonDAL.gCompId = 6011
        Dim cond As String = "acc.Account_Name LIKE '%" & Tag & "'"
        For Each t As DataTable In {Acc_Ledger_Master.GetDataTable(cond), Acc_Ledger_Master.GetDataTableSEARCH(cond),
                Acc_Ledger_Master.GetMenuDataTable(" AND " & cond), Acc_Ledger_Master.GetJVLedger(" AND " & cond, 0),
                Acc_Ledger_Master.GetTDSPARTYDataTable(cond)}
            ' Each list, read from company 6011, should hold mine and the all-firm ledger but
            ' neither Y nor W.
            Assert.Equal(2, t.Rows.Count)
            Assert.Equal(1, t.Select("Account_id=" & mine).Length)
            Assert.Equal(1, t.Select("Account_id=" & anyFirm).Length)
        Next
        ' With mine as the second argument, GetJVLedger gives one row instead of two.
        Assert.Equal(1, Acc_Ledger_Master.GetJVLedger(" AND " & cond, mine).Rows.Count)
        ' Filtering on company 6012 gives its two ledgers Y and W in table 0. Table 1 holds their
        ' bill lines, of which only W has one (W1).
        Dim ds As DataSet = Acc_Ledger_Master.GetData_Master(" AND acc.Comp_Id=6012 AND " & cond)
        Assert.Equal(2, ds.Tables(0).Rows.Count)
        Assert.Equal("W1", ds.Tables(1).Rows(0)("BILLNO"))
    End Sub
End Class
