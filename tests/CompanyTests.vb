' Companies, years, users, login, rights, settings, mail and database upkeep (companies 5001-5099).
<Collection("Company_Master")>
Public Class CompanyTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor runs before each one and
    ''' undoes any change a previous test made to the shared globals.
    ''' </summary>
    Public Sub New()
        ' Company_Master ids come from AUTO_INCREMENT: keep them in this class's range.
        CommonTests.Execute("ALTER TABLE Company_Master AUTO_INCREMENT = 5001")
        ' Inserts read these globals. The Global_Setting and MailConfiguration tests below find
        ' their rows under company 5001, and under whichever year the test set.
        CommonDAL.gCompId = 5001 : CommonDAL.gYearId = 5001 : CommonDAL.gLogId = 0
    End Sub

    ''' <summary>
    ''' A company model that is active, has a fixed GSTDATE and carries the given logo bytes; the
    ''' logo may be Nothing, as the first-run test passes.
    ''' </summary>
    Friend Shared Function NewCompany(name As String, logo As Byte()) As Model.Company_Master_Model
        Return New Model.Company_Master_Model With {.Comp_Name = name, .Company_Logo = logo, .Active = True, .GSTDATE = #4/1/2020#}
    End Function

    ''' <summary>
    ''' A year runs from the given start to the day before the same date a year later, so 1 April
    ''' 2090 gives 31 March 2091; the lock date is the start date.
    ''' </summary>
    Private Shared Function NewYear(comp As Integer, from As Date) As Model.FinancialYear_Model
        Return New Model.FinancialYear_Model With {.Comp_Id = comp, .FromDate = from, .ToDate = from.AddYears(1).AddDays(-1), .LOCKDATE = from, .Active = True}
    End Function

    <Fact>
    Public Sub CompanyInsertUpdateDeleteKeepTheLogo()
        Dim c = NewCompany("Co5001 Textiles", {1, 2, 3})
        ' Insert returns the new id as an object. The constructor's AUTO_INCREMENT reset is what
        ' makes the id 5001 or more.
        c.Comp_Id = CInt(New Company_Master().Insert(c))
        Assert.InRange(c.Comp_Id, 5001, Integer.MaxValue)
        Assert.Equal(New Byte() {1, 2, 3}, CommonTests.Query("SELECT Company_Logo FROM Company_Master WHERE Comp_Id=@p0", c.Comp_Id).Rows(0)(0))
        c.Comp_Name = "Co5001 Renamed" : c.Company_Logo = {9, 8}
        Assert.Equal(c.Comp_Id, New Company_Master().Update(c))
        ' GetDataTable takes a SQL fragment that starts with " AND" and is added to its own
        ' filter. The other GetDataTable and popup calls in these tests are used the same way.
        Dim row = Company_Master.GetDataTable(" AND Comp_Id=" & c.Comp_Id).Rows(0)
        Assert.Equal("Co5001 Renamed", row("Comp_Name"))
        Assert.Equal(New Byte() {9, 8}, row("Company_Logo"))
        ' Delete returns the number of rows it removed, so 1 here and an empty query after it.
        Assert.Equal(1, Company_Master.Delete(c.Comp_Id))
        Assert.Equal(0, CommonTests.Query("SELECT 1 FROM Company_Master WHERE Comp_Id=@p0", c.Comp_Id).Rows.Count)
    End Sub

    <Fact>
    Public Sub FirstRunAddsTheDefaultsOnce()
        ' Each first-run step returns a positive count the first time. It returns 0 on the second
        ' call because the defaults now exist.
        Dim cm As New Company_Master, id = CInt(cm.Insert(NewCompany("Co5001 First Run", Nothing)))
        Assert.InRange(cm.CheckCompany(), 1, Long.MaxValue)
        Assert.InRange(cm.CheckDefaultEntry(), 1, Long.MaxValue)
        ' At least 26 default entries are expected from the first ByDefaultEntry call.
        Assert.InRange(cm.ByDefaultEntry(), 26, Long.MaxValue)
        Assert.InRange(cm.ByDefaultTDSLEDGER(), 2, Long.MaxValue)
        Assert.Equal(0, cm.CheckDefaultEntry())
        Assert.Equal(0, cm.ByDefaultEntry())
        Assert.Equal(0, cm.ByDefaultTDSLEDGER())
        ' The new company gets 17 ledger groups and three ledgers, and the ledger named Cash is
        ' filed under the Cash-in-Hand group.
        Assert.Equal(17, CommonTests.Query("SELECT 1 FROM M_LedgerGroupMaster WHERE Company_Id=@p0", id).Rows.Count)
        Dim cash = CommonTests.Query("SELECT g.LedgerGroup_Name FROM Acc_Ledger_Master a JOIN M_LedgerGroupMaster g ON g.LedgerGroup_Id=a.Group_Id WHERE a.Comp_Id=@p0 AND a.Account_Name='Cash'", id)
        Assert.Equal("Cash-in-Hand", cash.Rows(0)(0))
        Assert.Equal(3, CommonTests.Query("SELECT 1 FROM Acc_Ledger_Master WHERE Comp_Id=@p0", id).Rows.Count)
        Dim books = M_Trans.GetBook_Setting(" AND COMPCODE=" & id).Rows.Cast(Of DataRow)()
        ' The eight default books must come back in this order, read as name plus type.
        Assert.Equal({"Sale SALE", "Sale Challan SALE CHALLAN", "Sale Order SALE ORDER", "Purchase PURCHASE", "Purchase Challan PURCHASE CHALLAN",
            "Purchase Order PURCHASE ORDER", "Payment PAYMENT", "Receipt RECEIPT"}, books.Select(Function(b) b("Book_Name") & " " & b("Book_Type")))
        ' Books 0, 1, 3 and 4 are Sale, Sale Challan, Purchase and Purchase Challan. The plain
        ' sale and purchase books answer Y, the challan books N.
        Assert.Equal({"Y", "N", "Y", "N"}, {0, 1, 3, 4}.Select(Function(i) M_Trans.Get_agnstbIsChlnType(CInt(books(i)("BOOKVNO")))))
        ' Each challan book's AGBOOKVNO points at an order book: Sale Challan to Sale Order,
        ' Purchase Challan to Purchase Order.
        Assert.Equal({"SALE ORDER", "PURCHASE ORDER"}, {1, 4}.Select(Function(i) books.Single(Function(b) b("BOOKVNO").Equals(books(i)("AGBOOKVNO")))("Book_Type")))
        ' The defaults are removed with direct SQL before the company row so that no rows for this
        ' id are left behind.
        CommonTests.Execute("DELETE FROM Acc_Ledger_Master WHERE Comp_Id=@p0; DELETE FROM M_LedgerGroupMaster WHERE Company_Id=@p0; DELETE FROM Book_Setting WHERE COMPCODE=@p0", id)
        Company_Master.Delete(id)
    End Sub

    <Fact>
    Public Sub FinancialYearsAndTheirNeighbours()
        ' Two back-to-back years for company 5010, April 2090 to March 2091 and April 2091 to
        ' March 2092.
        Dim fy As New FinancialYear_Master, y1 = NewYear(5010, #4/1/2090#), y2 = NewYear(5010, #4/1/2091#)
        y1.FYear_Id = CInt(fy.Insert(y1)) : y2.FYear_Id = CInt(fy.Insert(y2))
        y1.TCS = True
        Assert.Equal(y1.FYear_Id, fy.Update(y1))
        Dim rows = FinancialYear_Master.GetDataTable(" AND Comp_Id=5010")
        Assert.Equal(2, rows.Rows.Count)
        Assert.True(CBool(rows.Rows(0)("TCS")))
        ' GET_NEXT_PRV_YEARID searches within gCompId. Direction 1 from the first year gives the
        ' second, 0 from the second gives the first, and 1 from the last year gives 0.
        CommonDAL.gCompId = 5010
        Assert.Equal(y2.FYear_Id, M_Trans.GET_NEXT_PRV_YEARID(1, "2090-04-01", "2091-03-31"))
        Assert.Equal(y1.FYear_Id, M_Trans.GET_NEXT_PRV_YEARID(0, "2091-04-01", "2092-03-31"))
        Assert.Equal(0, M_Trans.GET_NEXT_PRV_YEARID(1, "2091-04-01", "2092-03-31"))
        ' Company 5011 gets the year holding today. From January to March it starts on 1 April of
        ' the previous calendar year, otherwise on 1 April of this one.
        Dim y3 = NewYear(5011, New Date(If(Today.Month < 4, Today.Year - 1, Today.Year), 4, 1))
        y3.FYear_Id = CInt(fy.Insert(y3))
        ' DEFAULT_FINANCIAL_YEAR must return a year id whose range contains today; y3 makes sure
        ' such a year exists.
        Dim def = CommonTests.Query("SELECT FromDate, ToDate FROM FinancialYear_Master WHERE FYear_Id=@p0", M_User.DEFAULT_FINANCIAL_YEAR()).Rows(0)
        Assert.InRange(Today, CDate(def(0)), CDate(def(1)))
        For Each y In {y1, y2, y3}
            Assert.Equal(1, FinancialYear_Master.Delete(y.FYear_Id))
        Next
    End Sub

    <Fact>
    Public Sub CheckYearSeesAnOverlappingYear()
        ' CheckYear returns a count of years. Two years starting in April and October 2090
        ' overlap, and the count rises by two. Once one is deleted it is back where it started, so
        ' each year of an overlapping pair is counted.
        Dim fy As New FinancialYear_Master, before = fy.CheckYear()
        Dim a = fy.Insert(NewYear(5012, #4/1/2090#)), b = fy.Insert(NewYear(5012, #10/1/2090#))
        Assert.Equal(before + 2, fy.CheckYear())
        FinancialYear_Master.Delete(CInt(b))
        Assert.Equal(before, fy.CheckYear())
        FinancialYear_Master.Delete(CInt(a))
    End Sub

    Private Shared Function NewUser(name As String, active As Boolean) As Long
        ' Any user left by an earlier run under the same name is removed first. Every new user has
        ' the password Pass5001, company 5001 and level 1.
        CommonTests.Execute("DELETE FROM M_Users WHERE User_Name=@p0", name)
        Return New M_User().Insert(New Model.M_User_Model With {.User_Name = name, .Password = "Pass5001", .IsActive = active, .Comp_Id = 5001, .Level_Id = 1})
    End Function

    <Fact>
    Public Sub UserInsertUpdateDelete()
        ' IsActive is not set here, so Update stores False. The row read back shows that the
        ' update overwrites every field.
        Dim u As New Model.M_User_Model With {.User_Id = CInt(NewUser("u5001crud", True)), .User_Name = "u5001crud2", .Password = "p", .Comp_Id = 5002}
        Assert.Equal(u.User_Id, New M_User().Update(u))
        Dim row = M_User.GetDataTable(" AND UserID=" & u.User_Id).Rows(0)
        Assert.Equal("u5001crud2", row("User_Name"))
        Assert.Equal(5002, CInt(row("Comp_Id")))
        Assert.False(CBool(row("IsActive")))
        Assert.Equal(1, M_User.Delete(u.User_Id))
    End Sub

    <Fact>
    Public Sub LoginAndChangePassword()
        Dim id = NewUser("u5001login", True)
        ' CheckLogin returns the matching user row. ChangePassowrd takes the id, the new password
        ' and the old one, and returns 1 when the old one matches.
        Assert.Equal(id, CLng(M_User.CheckLogin("u5001login", "Pass5001", 1).Rows(0)("UserID")))
        Assert.Equal(1, M_User.ChangePassowrd(CInt(id), "New5001", "Pass5001"))
        Assert.Equal(1, M_User.CheckLogin("u5001login", "New5001", 1).Rows.Count)
        M_User.Delete(CInt(id))
    End Sub

    <Fact>
    Public Sub LoginRefusesAWrongPasswordOrAnInactiveUser()
        Dim id = NewUser("u5001wrong", True), off = NewUser("u5001off", False)
        Assert.Equal(0, M_User.CheckLogin("u5001wrong", "Wrong", 1).Rows.Count)
        ' The lowercase pass5001 is refused, so the password comparison is case-sensitive. The
        ' same wrong case makes ChangePassowrd return 0 and leaves the old password working.
        Assert.Equal(0, M_User.CheckLogin("u5001wrong", "pass5001", 1).Rows.Count)
        Assert.Equal(0, M_User.CheckLogin("u5001off", "Pass5001", 1).Rows.Count)
        Assert.Equal(0, M_User.ChangePassowrd(CInt(id), "Other", "pass5001"))
        Assert.Equal(1, M_User.CheckLogin("u5001wrong", "Pass5001", 1).Rows.Count)
        M_User.Delete(CInt(id)) : M_User.Delete(CInt(off))
    End Sub

    <Fact>
    Public Sub RightsOfAUserAreSavedAndShownForHimOnly()
        ' Leftover rights of both users are removed first, because Delete works by user id.
        Roll_Permission.Delete(5001) : Roll_Permission.Delete(5002)
        Dim rp As New Roll_Permission, p As New Model.Roll_Permission_Model With {.UserID = 5001, .FormID = 3, .Can_View = True}
        Assert.InRange(rp.Insert(p), 1, Long.MaxValue)
        p.Can_Edit = True
        Assert.Equal(1, rp.Update(p))
        Assert.True(CBool(Roll_Permission.GetUserPermission(5001).Rows(0)("Can_Edit")))
        ' GetAllFormName lists form 3 for either user. Can_View is true only for the user who
        ' holds the right, and 5002 has no rows in GetUserPermission.
        Dim mine = Roll_Permission.GetAllFormName(5001).Select("FormID=3")(0), other = Roll_Permission.GetAllFormName(5002).Select("FormID=3")(0)
        Assert.True(CBool(mine("Can_View")))
        Assert.False(CBool(other("Can_View")))
        Assert.Equal(0, Roll_Permission.GetUserPermission(5002).Rows.Count)
        Assert.Equal(1, Roll_Permission.Delete(5001))
    End Sub

    Private Shared Function SaveSetting(add1 As String) As Long
        ' Insert returns the setting id; the row is stamped with the current company and year.
        Return New Global_Setting().Insert(New Model.Global_Setting_Model With {.Add1 = add1, .Add1R = 2.5, .ROUNDOFFJVNAME = "Round Off", .STOCKVIEW = True})
    End Function

    <Fact>
    Public Sub GlobalSettingIsSavedAndRead()
        ' Each setting test uses its own year so that neither finds the other's row.
        CommonDAL.gYearId = 5020
        Dim id = SaveSetting("Freight")
        Dim row = Global_Setting.GetDataTable(" AND Setting_Id=" & id).Tables(0).Rows(0)
        Assert.Equal("Freight", row("Add1"))
        Assert.Equal(2.5D, CDec(row("Add1R")))
    End Sub

    <Fact>
    Public Sub GlobalSettingSavedAgainReplacesTheFirst()
        CommonDAL.gYearId = 5021
        Dim id = SaveSetting("First")
        ' A second save for the same company and year returns the first id and overwrites it,
        ' leaving one row with the newer values.
        Assert.Equal(id, SaveSetting("Second"))
        Dim rows = Global_Setting.GetDataTable(" AND COMPCODE=5001 AND YEARID=5021").Tables(0)
        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal("Second", rows.Rows(0)("Add1"))
    End Sub

    <Fact>
    Public Sub MailConfigurationInsertUpdateDelete()
        Dim mc As New MailConfiguration, m As New Model.MailConfiguration_Model With {.SenderMailId = "a5001@x.in", .SmtpServer = "smtp.x.in", .SmtpServerPort = 25}
        m.ConfigId = CInt(mc.Insert(m))
        m.SmtpServerPort = 587
        Assert.Equal(m.ConfigId, mc.Update(m))
        Dim row = MailConfiguration.GetDataTable(" AND ConfigId=" & m.ConfigId).Rows(0)
        Assert.Equal(587, CInt(row("SmtpServerPort")))
        ' CompId is not set on the model; it comes from gCompId.
        Assert.Equal(5001, CInt(row("CompId")))
        Assert.Equal(1, MailConfiguration.Delete(m.ConfigId))
    End Sub

    <Fact>
    Public Sub BulkMailHistoryIsRecorded()
        Dim id = New SendBulkMailHistory().Insert(New Model.SendBulkMailHistory_Model With {.FromEmailId = "a5001@x.in", .ToEmailId = "b@y.in", .MailSubject = "Bill", .MailStatus = "Sent", .UserId = 5001})
        Assert.Equal("Bill", CommonTests.Query("SELECT MailSubject FROM SendBulkMailHistory WHERE Mail_Id=@p0", id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub BackupCopiesTheTablesAndItsNameIsRecorded()
        ' DBBackup returns 1 and creates a schema named after the current database plus _bk. The
        ' backslash makes the underscore literal in LIKE, and the descending order picks the
        ' newest backup.
        Assert.Equal(1, M_User.DBBackup())
        Dim bk = CommonTests.Query("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME LIKE CONCAT(DATABASE(), '\_bk%') ORDER BY 1 DESC").Rows(0)(0)
        Assert.Equal(32, CInt(CommonTests.Query("SELECT COUNT(*) FROM `" & bk & "`.Form_Master").Rows(0)(0)))
        CommonTests.Execute("DROP DATABASE `" & bk & "`")
        ' A second export for the same company and dates returns the same Backup_Id and replaces
        ' the stored name.
        Dim id = M_Trans.DATABASEEXPORTUPDATE("5001", "2090-04-01", "2091-03-31", "bk5001a")
        Assert.Equal(id, M_Trans.DATABASEEXPORTUPDATE("5001", "2090-04-01", "2091-03-31", "bk5001b"))
        Assert.Equal("bk5001b", Company_Master.GetBACKUPDBNAMElist("").Select("Backup_Id=" & id)(0)("BackupDbName"))
        ' ShrinkDb is called only to show that it completes.
        Company_Master.ShrinkDb()
    End Sub

    <Fact>
    Public Sub ImportCopiesTheRowsOfImpgainAndUndoRemovesThem()
        ' An IMPGAIN schema is built with one MailConfiguration row, id 5090, for the import to
        ' copy.
        CommonTests.Execute("DELETE FROM MailConfiguration WHERE ConfigId=5090; DROP DATABASE IF EXISTS IMPGAIN; CREATE DATABASE IMPGAIN; " &
          "CREATE TABLE IMPGAIN.MailConfiguration LIKE MailConfiguration; INSERT INTO IMPGAIN.MailConfiguration (ConfigId, SenderMailId) VALUES (5090, 'imp5001')")
        Assert.Equal(1, Company_Master.Getimpdblist("").Select("DbName='impgain'").Length)
        ' After import the row is in the live table, IMPGAIN is no longer listed, and an undo
        ' entry is recorded under the given name.
        Assert.Equal(1, Company_Master.IMPORTDATABASE("", "", "", "imp5001"))
        Assert.Equal("imp5001", CommonTests.Query("SELECT SenderMailId FROM MailConfiguration WHERE ConfigId=5090").Rows(0)(0))
        Assert.Equal(0, Company_Master.Getimpdblist("").Select("DbName='impgain'").Length)
        Assert.Equal(1, Company_Master.GetUndoimpdblist("").Select("ImpDbName='imp5001'").Length)
        ' Undo removes the copied row and its undo entry.
        Assert.Equal(1, Company_Master.UNDO_IMPORT_DATABASE("imp5001"))
        Assert.Equal(0, CommonTests.Query("SELECT 1 FROM MailConfiguration WHERE ConfigId=5090").Rows.Count)
        Assert.Equal(0, Company_Master.GetUndoimpdblist("").Select("ImpDbName='imp5001'").Length)
    End Sub

    ' Without IMPGAIN both take their error path, whose message box needs a display that the tests lack.
    <Fact>
    Public Sub ImportAndDetachFailWithoutImpgain()
        ' IMPGAIN is dropped so that both calls take their error path.
        CommonTests.Execute("DROP DATABASE IF EXISTS IMPGAIN")
        Assert.Throws(Of TypeInitializationException)(Function() Company_Master.DetachImpGain())
        Assert.Throws(Of TypeInitializationException)(Function() Company_Master.IMPORTDATABASE("", "", "", "none5001"))
        ' A failed import records no undo entry.
        Assert.Equal(0, Company_Master.GetUndoimpdblist("").Select("ImpDbName='none5001'").Length)
    End Sub

    <Fact>
    Public Sub DatabaseAttachedRunsTheScriptsOnceInMaster()
        ' The scripts are run against the master connection and refer back to the test database by
        ' name.
        Dim db = New SqlConnectionStringBuilder(SqlHelper.GetConnection()).InitialCatalog, m = SqlHelper.GetMasterConnection()
        ' The two procedures are dropped so the first call has to create them from the given
        ' scripts.
        SqlHelper.ExecuteNonQuery(m, CommandType.Text, "DROP PROCEDURE IF EXISTS Database_Dettach_Attach; DROP PROCEDURE IF EXISTS DBBackUpAuto")
        Assert.True(New M_User().DatabaseAttached(
            "CREATE PROCEDURE Database_Dettach_Attach() SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME='" & db & "'",
            "CREATE PROCEDURE DBBackUpAuto(INOUT p_RetVal BIGINT) CALL `" & db & "`.DBBackUpAuto(p_RetVal)"))
        ' The second call gets scripts that are not valid SQL and still returns True, so scripts
        ' are not run once the procedures exist.
        Assert.True(New M_User().DatabaseAttached("not run", "not run"))
    End Sub
End Class
