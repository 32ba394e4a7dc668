-- Diamond data that no call of src/ writes: each family of reports reads its own table.
-- Daily assortment entries (In_Out 'IN' or 'OUT'), in carats.
CREATE TABLE Assort_InOut (Assort_Id INT AUTO_INCREMENT PRIMARY KEY, Assort_Date DATETIME, In_Out VARCHAR(3), Carat DECIMAL(18,3));
-- Rough purchases and the rough issued from them to manufacturing.
CREATE TABLE Rough_Purchase (Rough_Purchase_Id INT AUTO_INCREMENT PRIMARY KEY, Branch_Id INT, Purchase_Date DATETIME,
  Party_Id INT, Lot_No VARCHAR(50), Pcs INT, Carat DECIMAL(18,3), Rate DECIMAL(18,2), Amount DECIMAL(18,2));
CREATE TABLE Rough_Mfg_Issue (IssueDetail_Id INT AUTO_INCREMENT PRIMARY KEY, Rough_Purchase_Id INT, Issue_Date DATETIME,
  Pcs INT, Carat DECIMAL(18,3));
-- Polished stones in and out of a branch's stock (In_Out 'IN' or 'OUT').
CREATE TABLE Branch_Stock (Stock_Id INT AUTO_INCREMENT PRIMARY KEY, Branch_Id INT, Entry_Date DATETIME, In_Out VARCHAR(3),
  Is_MixStock TINYINT(1), Shape_Id INT, Clarity_Id INT, Size_Id INT, Pcs INT, Carat DECIMAL(18,3));
-- Polish assortment of lots; Rate per carat in the purchase currency.
CREATE TABLE Polish_Assortment (Assort_Id INT AUTO_INCREMENT PRIMARY KEY, Lot_Id INT, Branch_Id INT, Assort_Date DATETIME,
  Shape_Id INT, Clarity_Id INT, Size_Id INT, Pcs INT, Carat DECIMAL(18,3), Rate DECIMAL(18,2));

DELIMITER $$
-- The Book_Type (SALE, PURCHASE, ...) of a transaction's book.
CREATE FUNCTION Rpt_Book(p_Book INT) RETURNS VARCHAR(30) READS SQL DATA
  RETURN (SELECT Book_Type FROM Book_Setting WHERE BOOKVNO = p_Book)$$
-- Graph periods: Type 'Day', 'Year', else months.
CREATE FUNCTION Rpt_Period(d DATETIME, t VARCHAR(20)) RETURNS VARCHAR(10) DETERMINISTIC
  RETURN DATE_FORMAT(d, CASE t WHEN 'Day' THEN '%Y-%m-%d' WHEN 'Year' THEN '%Y' ELSE '%Y-%m' END)$$

-- Postings into temporary Rpt_E, as GetAccBalance reads them: a transaction's NETAMT debits its party (ACCODE) in a
-- SALE book and credits it in a PURCHASE book (Book_Sign); a voucher debits ACCODE and credits CashBankCode, the reverse
-- on a receipt.
CREATE PROCEDURE Rpt_LedgerEntries()
BEGIN
  DROP TEMPORARY TABLE IF EXISTS Rpt_E;
  CREATE TEMPORARY TABLE Rpt_E AS
  SELECT ACCODE Account_id, COMPCODE Comp_Id, EDATE, 'T' Kind, VNO Id, `INOUT` Type, BILLNO Bill_No,
    IF(s > 0, NETAMT, 0) Debit, IF(s < 0, NETAMT, 0) Credit FROM (SELECT *, Book_Sign(BOOKVNO) s FROM M_Trans) t WHERE s <> 0
  UNION ALL SELECT IF(n = 1, ACCODE, CashBankCode), COMPCODE, EDATE, 'V', V_id, PayRecType, TRANVNO,
    IF((PayRecType LIKE 'R%') = (n = 2), AMOUNT, 0), IF((PayRecType LIKE 'R%') = (n = 1), AMOUNT, 0)
  FROM M_Ledger JOIN (SELECT 1 n UNION SELECT 2) k;
END$$
-- @Rpt_Open: the ledger's opening balance (Dr +, Cr -) plus its entries before p_From.
CREATE PROCEDURE Rpt_Open(p_Ledger INT, p_From DATETIME)
BEGIN
  CALL Rpt_LedgerEntries();
  SET @Rpt_Open = IFNULL((SELECT IF(DrCr = 'Cr', -1, 1) * IFNULL(Op_Balance, 0) FROM Acc_Ledger_Master WHERE Account_id = p_Ledger), 0)
    + (SELECT IFNULL(SUM(Debit - Credit), 0) FROM Rpt_E WHERE Account_id = p_Ledger AND DATE(EDATE) < DATE(p_From));
END$$
-- The ledger's entries between the dates (of p_Type where given), each with the balance after it over all of the
-- period's entries; the opening first when p_WithOpening.
CREATE PROCEDURE Rpt_Ledger(p_Ledger INT, p_From DATETIME, p_To DATETIME, p_Type VARCHAR(10), p_WithOpening TINYINT)
BEGIN
  CALL Rpt_Open(p_Ledger, p_From);
  IF p_WithOpening THEN SELECT p_Ledger Account_id, CAST(@Rpt_Open AS DECIMAL(18,2)) Opening; END IF;
  SELECT * FROM (SELECT EDATE, Kind, Id, Type, Bill_No, Debit, Credit,
    CAST(@Rpt_Open + SUM(Debit - Credit) OVER (ORDER BY EDATE, Kind, Id) AS DECIMAL(18,2)) Balance
  FROM Rpt_E WHERE Account_id = p_Ledger AND DATE(EDATE) BETWEEN DATE(p_From) AND DATE(p_To)) e
  WHERE IFNULL(p_Type, '') = '' OR Type = p_Type ORDER BY EDATE, Kind, Id;
END$$
CREATE PROCEDURE Get_AccountLedgerReport(p_Ledger_Id INT, p_From_Date DATETIME, p_To_Date DATETIME)
  CALL Rpt_Ledger(p_Ledger_Id, p_From_Date, p_To_Date, NULL, 1)$$
-- Ledger_Name picks the ledger; Type, where given, the kind of entry (a transaction's INOUT or a voucher's PayRecType).
CREATE PROCEDURE Get_AccountLedgerDetail(p_Ledger_Name VARCHAR(200), p_Type VARCHAR(10), p_From_Date DATETIME, p_To_Date DATETIME)
  CALL Rpt_Ledger((SELECT MIN(Account_id) FROM Acc_Ledger_Master WHERE Account_Name = p_Ledger_Name), p_From_Date, p_To_Date, p_Type, 1)$$
CREATE PROCEDURE Get_LedgerMonthlyDetail(p_Ledger_Id INT, p_From_Date DATETIME, p_To_Date DATETIME)
  CALL Rpt_Ledger(p_Ledger_Id, p_From_Date, p_To_Date, NULL, 0)$$
CREATE PROCEDURE Get_CashBankDetail(p_Ledger_Id INT, p_From_Date DATETIME, p_To_Date DATETIME)
  CALL Rpt_Ledger(p_Ledger_Id, p_From_Date, p_To_Date, NULL, 0)$$
CREATE PROCEDURE Get_LedgerMonthlySummary(p_Ledger_Id INT, p_From_Date DATETIME, p_To_Date DATETIME)
BEGIN
  CALL Rpt_Open(p_Ledger_Id, p_From_Date);
  SELECT DATE_FORMAT(EDATE, '%Y-%m') Month, SUM(Debit) Debit, SUM(Credit) Credit,
    CAST(@Rpt_Open + SUM(SUM(Debit - Credit)) OVER (ORDER BY DATE_FORMAT(EDATE, '%Y-%m')) AS DECIMAL(18,2)) Closing
  FROM Rpt_E WHERE Account_id = p_Ledger_Id AND DATE(EDATE) BETWEEN DATE(p_From_Date) AND DATE(p_To_Date)
  GROUP BY Month ORDER BY Month;
END$$
-- Branch and group ids are comma lists (empty for all): each ledger of them with its opening at From_Date, the
-- period's debits and credits (entries of those branches) and its closing (Dr +, Cr -).
CREATE PROCEDURE Get_AccountLedgerSummaryReport(p_BRANCH_ID TEXT, p_GROUP_ID TEXT, p_FROM_DATE DATETIME, p_TO_DATE DATETIME)
BEGIN
  CALL Rpt_LedgerEntries();
  SELECT *, Opening + Debit - Credit Closing FROM (
    SELECT a.Account_id, a.Account_Name, a.Group_Id, IF(a.DrCr = 'Cr', -1, 1) * IFNULL(a.Op_Balance, 0)
      + IFNULL(SUM(IF(DATE(e.EDATE) < DATE(p_FROM_DATE), e.Debit - e.Credit, 0)), 0) Opening,
      IFNULL(SUM(IF(DATE(e.EDATE) < DATE(p_FROM_DATE), 0, e.Debit)), 0) Debit,
      IFNULL(SUM(IF(DATE(e.EDATE) < DATE(p_FROM_DATE), 0, e.Credit)), 0) Credit
    FROM Acc_Ledger_Master a LEFT JOIN Rpt_E e ON e.Account_id = a.Account_id AND DATE(e.EDATE) <= DATE(p_TO_DATE)
      AND Rpt_In(e.Comp_Id, p_BRANCH_ID)
    WHERE Rpt_In(a.Comp_Id, p_BRANCH_ID) AND Rpt_In(a.Group_Id, p_GROUP_ID) GROUP BY a.Account_id) s ORDER BY Account_Name;
END$$
-- Each ledger's balance with all its entries (Closing).
CREATE PROCEDURE Get_LedgerSummaryBalance(p_Group_Id TEXT, p_Branch_Id TEXT)
  CALL Get_AccountLedgerSummaryReport(p_Branch_Id, p_Group_Id, '1000-01-01', '9999-12-31')$$
-- The summary of the ledgers in the groups 'Cash-in-Hand' and 'Bank Accounts' (none where there are no such groups: -1 is
-- no group's id).
CREATE PROCEDURE Get_CashBankSummary(p_From_Date DATETIME, p_To_Date DATETIME, p_Branch_Id TEXT)
  CALL Get_AccountLedgerSummaryReport(p_Branch_Id, IFNULL((SELECT GROUP_CONCAT(LedgerGroup_Id) FROM M_LedgerGroupMaster
    WHERE LedgerGroup_Name IN ('Cash-in-Hand', 'Bank Accounts') AND Rpt_In(Company_Id, p_Branch_Id)), '-1'), p_From_Date, p_To_Date)$$

-- Transactions of the branches into temporary Rpt_B: Kind their Book_Type, what vouchers settled of them
-- (D_Ledger.BILLVNO) and what is pending.
CREATE PROCEDURE Rpt_BranchBills(p_Branch TEXT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS Rpt_B;
  CREATE TEMPORARY TABLE Rpt_B AS
  SELECT t.VNO, t.COMPCODE Branch_Id, Rpt_Book(t.BOOKVNO) Kind, t.ACCODE Party_Id,
    a.Account_Name Party_Name, t.BILLNO, t.EDATE, t.DUEDATE, t.NETAMT, IFNULL(p.Paid, 0) Paid, t.NETAMT - IFNULL(p.Paid, 0) Pending
  FROM M_Trans t LEFT JOIN Acc_Ledger_Master a ON a.Account_id = t.ACCODE
    LEFT JOIN (SELECT BILLVNO, SUM(AMOUNT) Paid FROM D_Ledger GROUP BY BILLVNO) p ON p.BILLVNO = t.VNO
  WHERE Rpt_In(t.COMPCODE, p_Branch);
END$$
-- Pending sale and purchase bills due by Due_Date.
CREATE PROCEDURE Get_PaymentInfoDashboardData(p_Branch_Id TEXT, p_Due_Date DATETIME)
BEGIN
  CALL Rpt_BranchBills(p_Branch_Id);
  SELECT * FROM Rpt_B WHERE Kind IN ('SALE', 'PURCHASE') AND Pending <> 0 AND DATE(DUEDATE) <= DATE(p_Due_Date) ORDER BY DUEDATE, VNO;
END$$
-- Overdue pending bills of the books of Book_Type Voucher_Type (SALE, PURCHASE) with the days they are overdue.
CREATE PROCEDURE Get_PurchasePartyInterestReport(p_Voucher_Type VARCHAR(20), p_Branch_Id TEXT)
BEGIN
  CALL Rpt_BranchBills(p_Branch_Id);
  SELECT *, DATEDIFF(CURDATE(), DUEDATE) Days FROM Rpt_B WHERE Kind = p_Voucher_Type AND Pending <> 0
    AND DATE(DUEDATE) < CURDATE() ORDER BY Party_Name, DUEDATE;
END$$
-- Dates arrive as text. What vouchers dated in the range settled of the bills of the brokers (BROKACCODE1).
CREATE PROCEDURE BROKER_PAYMENT_REPORT(p_FROM_DATE DATETIME, p_TO_DATE DATETIME, p_BROKER_ID TEXT, p_BRANCH_ID TEXT)
  SELECT t.BROKACCODE1 Broker_Id, b.Account_Name Broker_Name, t.ACCODE Party_Id, a.Account_Name Party_Name, t.VNO, t.BILLNO,
    t.EDATE Bill_Date, t.NETAMT, m.V_id, m.EDATE Paid_Date, d.AMOUNT Paid
  FROM D_Ledger d JOIN M_Ledger m ON m.V_id = d.V_id JOIN M_Trans t ON t.VNO = d.BILLVNO
    LEFT JOIN Acc_Ledger_Master b ON b.Account_id = t.BROKACCODE1 LEFT JOIN Acc_Ledger_Master a ON a.Account_id = t.ACCODE
  WHERE t.BROKACCODE1 > 0 AND Rpt_In(t.BROKACCODE1, p_BROKER_ID) AND Rpt_In(m.COMPCODE, p_BRANCH_ID)
    AND DATE(m.EDATE) BETWEEN CAST(p_FROM_DATE AS DATE) AND CAST(p_TO_DATE AS DATE) ORDER BY Broker_Name, m.EDATE$$

-- Sales of the branches between the dates: the totals, then each party's.
CREATE PROCEDURE Get_SalesInfoDashboardData(p_Branch_Id TEXT, p_From_Date DATETIME, p_To_Date DATETIME)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS Rpt_S;
  CREATE TEMPORARY TABLE Rpt_S AS SELECT t.*, a.Account_Name Party_Name FROM M_Trans t LEFT JOIN Acc_Ledger_Master a
    ON a.Account_id = t.ACCODE WHERE Rpt_Book(t.BOOKVNO) = 'SALE' AND Rpt_In(t.COMPCODE, p_Branch_Id)
    AND DATE(t.EDATE) BETWEEN DATE(p_From_Date) AND DATE(p_To_Date);
  SELECT COUNT(*) Bills, IFNULL(SUM(GROSSAMT), 0) Gross, IFNULL(SUM(NETAMT), 0) Net FROM Rpt_S;
  SELECT ACCODE Party_Id, Party_Name, COUNT(*) Bills, SUM(GROSSAMT) Gross, SUM(NETAMT) Net FROM Rpt_S
    GROUP BY ACCODE, Party_Name ORDER BY Net DESC;
END$$
-- The party's sale bills of the branch between the dates.
CREATE PROCEDURE Get_PartyWiseSalesInfoDashboardData(p_Branch_Id INT, p_From_Date DATETIME, p_To_Date DATETIME, p_PartyId INT)
  SELECT VNO, BILLNO, EDATE, DUEDATE, GROSSAMT, NETAMT FROM M_Trans WHERE ACCODE = p_PartyId AND COMPCODE = p_Branch_Id
    AND Rpt_Book(BOOKVNO) = 'SALE' AND DATE(EDATE) BETWEEN DATE(p_From_Date) AND DATE(p_To_Date) ORDER BY EDATE, VNO$$
-- Sales of each month of the current financial year (from 1 April) to today, with the running total.
CREATE PROCEDURE Get_SaleYTDData(p_Branch_Id TEXT)
  SELECT DATE_FORMAT(EDATE, '%Y-%m') Month, SUM(NETAMT) Net, SUM(SUM(NETAMT)) OVER (ORDER BY DATE_FORMAT(EDATE, '%Y-%m')) YTD
  FROM M_Trans WHERE Rpt_Book(BOOKVNO) = 'SALE' AND Rpt_In(COMPCODE, p_Branch_Id) AND DATE(EDATE) <= CURDATE()
    AND EDATE >= MAKEDATE(YEAR(CURDATE()) - (MONTH(CURDATE()) < 4), 1) + INTERVAL 3 MONTH
  GROUP BY Month ORDER BY Month$$

-- Stock of each item of the branches into temporary Rpt_I: its opening, lines of PURCHASE... books in, of SALE... books
-- out (Rpt_Out).
CREATE PROCEDURE Rpt_BranchStock(p_Branch TEXT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS Rpt_I;
  CREATE TEMPORARY TABLE Rpt_I AS SELECT *, Opening + Inward - Outward Closing FROM (
    SELECT i.Item_Id, i.Item_Name, i.Item_Group_Id, IFNULL(i.Opn_Bal, 0) Opening,
      IFNULL(SUM(IF(Rpt_Out(m.Bt) = 0, m.QTY, 0)), 0) Inward, IFNULL(SUM(IF(Rpt_Out(m.Bt) = 1, m.QTY, 0)), 0) Outward
    FROM M_Item i LEFT JOIN (SELECT d.QUALVNO, d.QTY, Rpt_Book(t.BOOKVNO) Bt FROM D_Trans d
      JOIN M_Trans t ON t.VNO = d.TRANVNO WHERE Rpt_In(t.COMPCODE, p_Branch)) m ON m.QUALVNO = i.Item_Id
    WHERE Rpt_In(i.Company_Id, p_Branch) GROUP BY i.Item_Id) s;
END$$
CREATE PROCEDURE Get_StockDashboardData(p_Branch_Id TEXT)
BEGIN
  CALL Rpt_BranchStock(p_Branch_Id);
  SELECT * FROM Rpt_I ORDER BY Item_Name;
END$$
-- The same stock by item group.
CREATE PROCEDURE Get_StockSummaryDashboardData(p_Branch_Id TEXT)
BEGIN
  CALL Rpt_BranchStock(p_Branch_Id);
  SELECT s.Item_Group_Id, g.Item_Group_Name, SUM(Opening) Opening, SUM(Inward) Inward, SUM(Outward) Outward,
    SUM(Closing) Closing FROM Rpt_I s LEFT JOIN M_Item_Group g ON g.Item_Group_Id = s.Item_Group_Id
  GROUP BY s.Item_Group_Id, g.Item_Group_Name ORDER BY g.Item_Group_Name;
END$$
CREATE PROCEDURE Get_StockDashboardGraphData(p_Branch_Id INT, p_Type VARCHAR(20))
  SELECT Rpt_Period(t.EDATE, p_Type) Period, SUM(IF(Rpt_Out(b.Book_Type) = 0, d.QTY, 0)) Inward,
    SUM(IF(Rpt_Out(b.Book_Type) = 1, d.QTY, 0)) Outward FROM D_Trans d JOIN M_Trans t ON t.VNO = d.TRANVNO
    JOIN Book_Setting b ON b.BOOKVNO = t.BOOKVNO WHERE t.COMPCODE = p_Branch_Id GROUP BY Period ORDER BY Period$$

-- Rough lots of the branches: purchased, issued to manufacturing, in stock.
CREATE PROCEDURE Get_RoughStockDashboardData(p_Branch_Id TEXT)
  SELECT *, Pcs - Issued_Pcs Stock_Pcs, Carat - Issued_Carat Stock_Carat FROM (
    SELECT p.Rough_Purchase_Id, p.Branch_Id, p.Lot_No, p.Pcs, p.Carat, IFNULL(SUM(i.Pcs), 0) Issued_Pcs,
      IFNULL(SUM(i.Carat), 0) Issued_Carat FROM Rough_Purchase p LEFT JOIN Rough_Mfg_Issue i USING (Rough_Purchase_Id)
    WHERE Rpt_In(p.Branch_Id, p_Branch_Id) GROUP BY p.Rough_Purchase_Id) s ORDER BY Rough_Purchase_Id$$
CREATE PROCEDURE Get_RoughStockDashboardGraphData(p_Branch_Id INT, p_Type VARCHAR(20))
  SELECT Rpt_Period(d, p_Type) Period, SUM(pc) Purchased_Carat, SUM(ic) Issued_Carat FROM (
    SELECT Purchase_Date d, Carat pc, 0 ic FROM Rough_Purchase WHERE Branch_Id = p_Branch_Id
    UNION ALL SELECT i.Issue_Date, 0, i.Carat FROM Rough_Mfg_Issue i JOIN Rough_Purchase p USING (Rough_Purchase_Id)
    WHERE p.Branch_Id = p_Branch_Id) x GROUP BY Period ORDER BY Period$$
CREATE PROCEDURE Get_RoughPurchase_Report(p_Rough_Purchase_Id INT)
  SELECT * FROM Rough_Purchase WHERE Rough_Purchase_Id = p_Rough_Purchase_Id$$
-- The purchase, then its issues (the sub-report).
CREATE PROCEDURE Get_RoughPurchase_WithSubReport(p_Rough_Purchase_Id INT)
BEGIN
  CALL Get_RoughPurchase_Report(p_Rough_Purchase_Id);
  SELECT * FROM Rough_Mfg_Issue WHERE Rough_Purchase_Id = p_Rough_Purchase_Id ORDER BY Issue_Date, IssueDetail_Id;
END$$
CREATE PROCEDURE Get_RoughPurchase_MfgIssueReport(p_IssueDetail_Id INT)
  SELECT i.*, p.Branch_Id, p.Lot_No, p.Purchase_Date FROM Rough_Mfg_Issue i JOIN Rough_Purchase p USING (Rough_Purchase_Id)
  WHERE i.IssueDetail_Id = p_IssueDetail_Id$$

-- Carats assorted in and out each day.
CREATE PROCEDURE Get_DailyAssortInOutCts(p_FromDate DATETIME, p_ToDate DATETIME)
  SELECT DATE(Assort_Date) Assort_Date, SUM(IF(In_Out = 'IN', Carat, 0)) In_Cts, SUM(IF(In_Out = 'OUT', Carat, 0)) Out_Cts
  FROM Assort_InOut WHERE DATE(Assort_Date) BETWEEN DATE(p_FromDate) AND DATE(p_ToDate) GROUP BY 1 ORDER BY 1$$

-- Branch stock calls: Shape, Clarity and Size ids are comma lists (empty for all). Each day of the range with
-- entries: opening, carats in and out, closing.
CREATE PROCEDURE BranchWise_Stock_InOut_GetSummary(p_Branch_Id INT, p_From_Date DATETIME, p_To_Date DATETIME,
  p_Is_MixStock TINYINT(1), p_Shape_Id TEXT, p_Clarity_Id TEXT, p_Size_Id TEXT)
  SELECT Generate_Date, Closing_Carat - In_Carat + Out_Carat Opening_Carat, In_Carat, Out_Carat, Closing_Carat FROM (
    SELECT DATE(Entry_Date) Generate_Date, SUM(IF(In_Out = 'IN', Carat, 0)) In_Carat, SUM(IF(In_Out = 'OUT', Carat, 0)) Out_Carat,
      SUM(SUM(IF(In_Out = 'IN', Carat, -Carat))) OVER (ORDER BY DATE(Entry_Date)) Closing_Carat
    FROM Branch_Stock WHERE Branch_Id = p_Branch_Id AND Is_MixStock = p_Is_MixStock AND Rpt_In(Shape_Id, p_Shape_Id)
      AND Rpt_In(Clarity_Id, p_Clarity_Id) AND Rpt_In(Size_Id, p_Size_Id) AND DATE(Entry_Date) <= DATE(p_To_Date)
    GROUP BY 1) s WHERE Generate_Date >= DATE(p_From_Date) ORDER BY Generate_Date$$
-- The entries of Type (IN or OUT) on Generate_Date, within the range.
CREATE PROCEDURE BranchWise_Stock_InOut_GetDetail(p_Branch_Id INT, p_Type VARCHAR(3), p_From_Date DATETIME,
  p_To_Date DATETIME, p_Generate_Date DATETIME, p_Is_MixStock TINYINT(1), p_Shape_Id TEXT, p_Clarity_Id TEXT, p_Size_Id TEXT)
  SELECT * FROM Branch_Stock WHERE Branch_Id = p_Branch_Id AND In_Out = p_Type AND DATE(Entry_Date) = DATE(p_Generate_Date)
    AND DATE(Entry_Date) BETWEEN DATE(p_From_Date) AND DATE(p_To_Date) AND Is_MixStock = p_Is_MixStock
    AND Rpt_In(Shape_Id, p_Shape_Id) AND Rpt_In(Clarity_Id, p_Clarity_Id) AND Rpt_In(Size_Id, p_Size_Id) ORDER BY Stock_Id$$
-- Each shape, clarity and size: opening at From_Date, carats in and out in the range, closing.
CREATE PROCEDURE Get_BranchWise_DiamondSummary(p_Branch_Id INT, p_From_Date DATETIME, p_To_Date DATETIME,
  p_Is_MixStock TINYINT(1), p_Shape_Id TEXT, p_Clarity_Id TEXT, p_Size_Id TEXT)
  SELECT Shape_Id, Clarity_Id, Size_Id,
    SUM(IF(DATE(Entry_Date) < DATE(p_From_Date), IF(In_Out = 'IN', Carat, -Carat), 0)) Opening_Carat,
    SUM(IF(DATE(Entry_Date) >= DATE(p_From_Date) AND In_Out = 'IN', Carat, 0)) In_Carat,
    SUM(IF(DATE(Entry_Date) >= DATE(p_From_Date) AND In_Out = 'OUT', Carat, 0)) Out_Carat,
    SUM(IF(In_Out = 'IN', Carat, -Carat)) Closing_Carat
  FROM Branch_Stock WHERE Branch_Id = p_Branch_Id AND Is_MixStock = p_Is_MixStock AND Rpt_In(Shape_Id, p_Shape_Id)
    AND Rpt_In(Clarity_Id, p_Clarity_Id) AND Rpt_In(Size_Id, p_Size_Id) AND DATE(Entry_Date) <= DATE(p_To_Date)
  GROUP BY Shape_Id, Clarity_Id, Size_Id ORDER BY Shape_Id, Clarity_Id, Size_Id$$
-- The entries of the day From_Date.
CREATE PROCEDURE Get_BranchWise_DiamondDetail(p_Branch_Id INT, p_From_Date DATETIME, p_Is_MixStock TINYINT(1),
  p_Shape_Id TEXT, p_Clarity_Id TEXT, p_Size_Id TEXT)
  SELECT * FROM Branch_Stock WHERE Branch_Id = p_Branch_Id AND DATE(Entry_Date) = DATE(p_From_Date)
    AND Is_MixStock = p_Is_MixStock AND Rpt_In(Shape_Id, p_Shape_Id) AND Rpt_In(Clarity_Id, p_Clarity_Id)
    AND Rpt_In(Size_Id, p_Size_Id) ORDER BY Stock_Id$$

-- Dates arrive as text. Each lot of the branches assorted in the range, with its totals.
CREATE PROCEDURE Polish_Assortment_GetLotDetail(p_FROM_DATE DATETIME, p_TO_DATE DATETIME, p_BRANCH_ID TEXT)
  SELECT Lot_Id, Branch_Id, MIN(Assort_Date) Assort_Date, SUM(Pcs) Pcs, SUM(Carat) Carat, SUM(Carat * Rate) Amount
  FROM Polish_Assortment WHERE Rpt_In(Branch_Id, p_BRANCH_ID)
    AND DATE(Assort_Date) BETWEEN CAST(p_FROM_DATE AS DATE) AND CAST(p_TO_DATE AS DATE)
  GROUP BY Lot_Id, Branch_Id ORDER BY Lot_Id$$
-- The lines of the lots (comma list), Amount converted at CURRENCY_RATE and divided by DISPLAY_BY.
CREATE PROCEDURE POLISH_ASSORTMENT_GETDATA(p_LOT_ID TEXT, p_CURRENCY_RATE DOUBLE, p_DISPLAY_BY DOUBLE)
  SELECT *, Carat * Rate * p_CURRENCY_RATE / p_DISPLAY_BY Amount FROM Polish_Assortment WHERE Rpt_In(Lot_Id, p_LOT_ID)
  ORDER BY Lot_Id, Assort_Id$$
DELIMITER ;
