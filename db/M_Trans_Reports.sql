-- Account, stock and GST reports of M_Trans. Dates come as text into DATE parameters, read as SQL Server reads them;
-- lists (partyField, QualityField, ...) are comma-separated ids, an empty one taking all.
DELIMITER $$
CREATE FUNCTION Rpt_In(p_Id INT, p_List TEXT) RETURNS INT DETERMINISTIC
  RETURN IFNULL(p_List, '') = '' OR FIND_IN_SET(p_Id, REPLACE(p_List, ' ', '')) > 0$$
-- Ledger groups: a group named ...Sale... or ...Income... is income, ...Purchase... or ...Expense... expense (these make
-- the P&L); any other is a balance sheet group, its ledgers assets when their balance is debit, liabilities when credit.
CREATE FUNCTION Rpt_Kind(p_Group VARCHAR(200)) RETURNS CHAR(1) DETERMINISTIC
  RETURN CASE WHEN p_Group REGEXP 'sale|income' THEN 'I' WHEN p_Group REGEXP 'purchase|expense' THEN 'E' ELSE 'B' END$$
-- Stock: a line goes out (1) in a book of type SALE..., in (0) in a PURCHASE... book, neither (NULL) in an order book
-- (...ORDER...) or any other.
CREATE FUNCTION Rpt_Out(p_Type VARCHAR(30)) RETURNS INT DETERMINISTIC
  RETURN CASE WHEN p_Type LIKE '%ORDER%' THEN NULL WHEN p_Type LIKE 'SALE%' THEN 1 WHEN p_Type LIKE 'PURCHASE%' THEN 0 END$$

-- Account entries of company p_CompId and year p_YearId (any when NULL) in temporary table E, debit in Dr, credit in Cr:
-- ledger openings (Src 'O', dated 1900-01-01); SALE and PURCHASE bills (Src 'T'), the party debited (sale) or credited
-- with NETAMT, and on the other side the book, as ledger -BOOKVNO of kind income or expense, with NETAMT less the GST
-- (TCGST, TSGST, TIGST, TCESS), and the GST as ledger 0 of group Duties & Taxes, 'Output GST' on sales, 'Input GST' on
-- purchases; vouchers (Src 'V') debiting ACCODE and crediting CashBankCode, the reverse on a receipt (PayRecType 'R...').
-- Ledger 0 is no ledger of Acc_Ledger_Master: its Account_Name tells which account it is. SearchParam: a condition on E.
CREATE PROCEDURE Rpt_Entries(p_CompId INT, p_YearId INT, p_SearchParam TEXT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS E0, E;
  CREATE TEMPORARY TABLE E0 AS SELECT x.Src, x.VNO, x.BOOKVNO, x.EDATE, x.BILLNO, x.Account_id,
    IFNULL(a.Account_Name, x.Book) Account_Name, a.Group_Id, IFNULL(x.Book_Type, g.LedgerGroup_Name) Group_Name,
    IFNULL(x.Kind, Rpt_Kind(g.LedgerGroup_Name)) Kind, x.Other_id, x.Dr, x.Cr, x.COMPCODE, x.YEARID
  FROM (SELECT 'O' Src, 0 VNO, 0 BOOKVNO, DATE('1900-01-01') EDATE, CAST('' AS CHAR(50)) BILLNO, Account_id, 0 Other_id,
      IF(DrCr = 'Cr', 0, IFNULL(Op_Balance, 0)) Dr, IF(DrCr = 'Cr', Op_Balance, 0) Cr, Comp_Id COMPCODE, NULL YEARID,
      NULL Book, NULL Book_Type, NULL Kind FROM Acc_Ledger_Master
    UNION ALL SELECT 'T', VNO, t.BOOKVNO, DATE(EDATE), BILLNO, CASE k WHEN 0 THEN -t.BOOKVNO WHEN 1 THEN ACCODE ELSE 0 END,
      IF(k = 1, -t.BOOKVNO, ACCODE), IF((k = 1) = s, n * NETAMT + m * g, 0), IF((k = 1) = s, 0, n * NETAMT + m * g),
      t.COMPCODE, YEARID,
      ELT(k + 1, Book_Name, NULL, IF(s, 'Output GST', 'Input GST')), ELT(k + 1, Book_Type, NULL, 'Duties & Taxes'),
      ELT(k + 1, IF(s, 'I', 'E'), NULL, 'B')
    FROM (SELECT *, IFNULL(TCGST, 0) + IFNULL(TSGST, 0) + IFNULL(TIGST, 0) + IFNULL(TCESS, 0) g FROM M_Trans) t
      JOIN (SELECT *, Book_Type = 'SALE' s FROM Book_Setting WHERE Book_Type IN ('SALE', 'PURCHASE')) b
      ON b.BOOKVNO = t.BOOKVNO JOIN (SELECT 0 k, 1 n, -1 m UNION SELECT 1, 1, 0 UNION SELECT 2, 0, 1) k WHERE k < 2 OR g <> 0
    UNION ALL SELECT 'V', V_id, BOOKVNO, DATE(EDATE), TRANVNO, IF(k, ACCODE, CashBankCode), IF(k, CashBankCode, ACCODE),
      IF(k XOR r, AMOUNT, 0), IF(k XOR r, 0, AMOUNT), COMPCODE, YEARID, NULL, NULL, NULL
    FROM (SELECT *, PayRecType LIKE 'R%' r FROM M_Ledger) l JOIN (SELECT 0 k UNION SELECT 1) k) x
  LEFT JOIN Acc_Ledger_Master a ON a.Account_id = x.Account_id LEFT JOIN M_LedgerGroupMaster g ON g.LedgerGroup_Id = a.Group_Id
  WHERE IFNULL(x.COMPCODE = p_CompId, 1) AND IFNULL(x.YEARID = p_YearId, 1);
  EXECUTE IMMEDIATE CONCAT('CREATE TEMPORARY TABLE E AS SELECT * FROM E0 WHERE 1=1 ', IFNULL(p_SearchParam, ''));
END$$
-- Each ledger of E: opening before p_From, debits and credits from p_From to p_To, closing (debit +).
CREATE PROCEDURE Rpt_Balances(p_From DATE, p_To DATE)
  SELECT Account_id, Account_Name, Group_Name, SUM(IF(EDATE < p_From, Dr - Cr, 0)) Opening, SUM(IF(EDATE < p_From, 0, Dr)) Debit,
    SUM(IF(EDATE < p_From, 0, Cr)) Credit, SUM(Dr - Cr) Closing FROM E WHERE EDATE <= p_To
  GROUP BY Account_id, Account_Name, Group_Name ORDER BY Group_Name, Account_Name$$

-- Stock lines of company p_CompId (any when NULL) in temporary table S: item openings (Src 'O', M_Item.Opn_Bal in at
-- Opn_Rate, dated 1900-01-01) and transaction lines (Src 'T', QTY in or out by Rpt_Out). SearchParam: a condition on S.
CREATE PROCEDURE Rpt_Stock(p_CompId INT, p_SearchParam TEXT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS S0, S;
  CREATE TEMPORARY TABLE S0 AS SELECT x.*, i.Item_Name, i.HSN_No, a.Account_Name Party, a.GST_TIN_NO FROM (
    SELECT 'O' Src, 0 VNO, 0 D_VNO, 0 BOOKVNO, CAST(NULL AS CHAR(30)) Book_Type, 0 ACCODE, Company_Id COMPCODE, NULL YEARID,
      0 LOCATVNO, DATE('1900-01-01') EDATE, CAST('' AS CHAR(50)) BILLNO, Item_Id QUALVNO, 0 COLOVNO, 0 DESIGNVNO, 0 SIZEVNO,
      0 PCS, IFNULL(Opn_Bal, 0) QTY, IFNULL(Opn_Bal, 0) InQty, 0 OutQty, Opn_Rate RATE, 0 AMOUNT, 0 GSTP, 0 CGST, 0 SGST,
      0 IGST, 0 CESS FROM M_Item
    UNION ALL SELECT 'T', t.VNO, d.D_VNO, t.BOOKVNO, b.Book_Type, t.ACCODE, t.COMPCODE, t.YEARID, t.LOCATVNO, DATE(t.EDATE),
      t.BILLNO, d.QUALVNO, d.COLOVNO, d.DESIGNVNO, d.SIZEVNO, d.PCS, d.QTY, IF(Rpt_Out(b.Book_Type) = 0, d.QTY, 0),
      IF(Rpt_Out(b.Book_Type) = 1, d.QTY, 0), d.RATE, d.AMOUNT, d.GSTP, d.CGST, d.SGST, d.IGST, d.CESS
    FROM M_Trans t JOIN D_Trans d ON d.TRANVNO = t.VNO LEFT JOIN Book_Setting b ON b.BOOKVNO = t.BOOKVNO) x
  LEFT JOIN M_Item i ON i.Item_Id = x.QUALVNO LEFT JOIN Acc_Ledger_Master a ON a.Account_id = x.ACCODE
  WHERE IFNULL(x.COMPCODE = p_CompId, 1);
  EXECUTE IMMEDIATE CONCAT('CREATE TEMPORARY TABLE S AS SELECT * FROM S0 WHERE 1=1 ', IFNULL(p_SearchParam, ''));
END$$
-- Transactions of company p_CompId (any when NULL) in temporary table B, each with what vouchers dated up to p_Rcv (any
-- when NULL) settled of it (D_Ledger.BILLVNO) and the rest pending.
CREATE PROCEDURE Rpt_Bills(p_CompId INT, p_Rcv DATE)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS B;
  CREATE TEMPORARY TABLE B AS SELECT *, NETAMT - Received Pending FROM (SELECT t.VNO, t.BOOKVNO, b.Book_Type, t.ACCODE,
    a.Account_Name Party, DATE(t.EDATE) EDATE, DATE(t.CHALDATE) CHALDATE, t.BILLNO, t.BROKACCODE1, t.GROSSAMT, t.NETAMT,
    t.COMPCODE, t.DISPLAYINOUTSTANDING,
    (SELECT IFNULL(SUM(dl.AMOUNT), 0) FROM D_Ledger dl JOIN M_Ledger l ON l.V_id = dl.V_id
      WHERE dl.BILLVNO = t.VNO AND DATE(l.EDATE) <= IFNULL(p_Rcv, l.EDATE)) Received
    FROM M_Trans t LEFT JOIN Book_Setting b ON b.BOOKVNO = t.BOOKVNO LEFT JOIN Acc_Ledger_Master a ON a.Account_id = t.ACCODE
    WHERE IFNULL(t.COMPCODE = p_CompId, 1)) x;
END$$

-- The company's stock into E for the P&L from p_From (from the items' openings when NULL) to p_To, valued first in first
-- out (Rpt_Fifo) as ledger 0 of group Stock-in-Hand (Src 'S'): the opening stock (p_Open) an expense, the closing stock
-- (p_Close) an income.
CREATE PROCEDURE Rpt_StockEntries(p_CompId INT, p_From DATE, p_To DATE, OUT p_Open DECIMAL(18,2), OUT p_Close DECIMAL(18,2))
BEGIN
  CALL Rpt_Stock(p_CompId, NULL);
  CALL Rpt_Fifo(IFNULL(p_From - INTERVAL 1 DAY, '1900-01-01'), 0);
  SELECT IFNULL(SUM(Value), 0) INTO p_Open FROM F;
  CALL Rpt_Fifo(p_To, 0);
  SELECT IFNULL(SUM(Value), 0) INTO p_Close FROM F;
  INSERT INTO E (Src, EDATE, Account_id, Account_Name, Group_Name, Kind, Dr, Cr, COMPCODE) VALUES
    ('S', IFNULL(p_From, '1900-01-01'), 0, 'Opening Stock', 'Stock-in-Hand', 'E', p_Open, 0, p_CompId),
    ('S', p_To, 0, 'Closing Stock', 'Stock-in-Hand', 'I', 0, p_Close, p_CompId);
  DELETE FROM E WHERE Src = 'S' AND Dr = Cr;
END$$
-- P&L from p_FDate (from the first entry when NULL) to p_Date: each income and expense ledger's amount (credit less debit
-- for income, debit less credit for expense), with the opening and closing stock, then the totals and the net profit.
-- RptType, Mnth, P_YearData: not used.
CREATE PROCEDURE GET_PL_REPORT(p_CompId INT, p_RptType VARCHAR(50), p_YearId INT, p_Mnth INT, p_Date DATE,
  p_P_YearData INT, p_FDate DATE)
BEGIN
  DECLARE o, c DECIMAL(18,2);
  CALL Rpt_Entries(p_CompId, p_YearId, NULL);
  DELETE FROM E WHERE Kind = 'B' OR EDATE NOT BETWEEN IFNULL(p_FDate, EDATE) AND p_Date;
  CALL Rpt_StockEntries(p_CompId, p_FDate, p_Date, o, c);
  SELECT IF(Kind = 'I', 'Income', 'Expense') Side, Group_Name, Account_id, Account_Name,
    SUM(IF(Kind = 'I', Cr - Dr, Dr - Cr)) Amount FROM E GROUP BY Kind, Group_Name, Account_id, Account_Name
    ORDER BY Kind DESC, Group_Name, Account_Name;
  SELECT IFNULL(SUM(IF(Kind = 'I', Cr - Dr, 0)), 0) Income, IFNULL(SUM(IF(Kind = 'E', Dr - Cr, 0)), 0) Expense,
    IFNULL(SUM(Cr - Dr), 0) NetProfit FROM E;
END$$
CREATE PROCEDURE GET_PL_REPORT1(p_CompId INT, p_RptType VARCHAR(50), p_YearId INT, p_Mnth INT, p_Date DATE,
  p_P_YearData INT, p_FDate DATE)
  CALL GET_PL_REPORT(p_CompId, p_RptType, p_YearId, p_Mnth, p_Date, p_P_YearData, p_FDate)$$
CREATE PROCEDURE GET_PL_REPORT_PRINT(p_CompId INT, p_RptType VARCHAR(50), p_YearId INT, p_Mnth INT, p_Date DATE,
  p_P_YearData INT)
  CALL GET_PL_REPORT(p_CompId, p_RptType, p_YearId, p_Mnth, p_Date, p_P_YearData, NULL)$$
-- Balance sheet at p_Date: each balance sheet ledger's balance, the closing stock and the net profit of the P&L ledgers
-- and stock, on the side of their balance, then the totals. The opening stock, which no ledger's opening balance
-- carries, stands as the difference in opening balances. RptType, Mnth, P_YearData: not used.
CREATE PROCEDURE GET_BALANCESHEET_REPORT(p_CompId INT, p_RptType VARCHAR(50), p_YearId INT, p_Mnth INT, p_Date DATE,
  p_P_YearData INT)
BEGIN
  DECLARE o, c DECIMAL(18,2);
  CALL Rpt_Entries(p_CompId, p_YearId, NULL);
  CALL Rpt_StockEntries(p_CompId, NULL, p_Date, o, c);
  INSERT INTO E (Src, EDATE, Account_id, Account_Name, Group_Name, Kind, Dr, Cr) VALUES
    ('S', p_Date, 0, 'Closing Stock', 'Stock-in-Hand', 'B', c, 0),
    ('S', '1900-01-01', 0, 'Difference in Opening Balances', 'Difference in Opening Balances', 'B', 0, o);
  DROP TEMPORARY TABLE IF EXISTS BS;
  CREATE TEMPORARY TABLE BS AS SELECT IF(Kind = 'B', Group_Name, 'Profit & Loss') Group_Name, IF(Kind = 'B', Account_id, 0)
    Account_id, IF(Kind = 'B', Account_Name, 'Net Profit') Account_Name, SUM(Dr - Cr) b FROM E WHERE EDATE <= p_Date
    GROUP BY 1, 2, 3 HAVING b <> 0;
  SELECT IF(b < 0, 'Liabilities', 'Assets') Side, Group_Name, Account_id, Account_Name, ABS(b) Amount FROM BS
    ORDER BY Side, Group_Name, Account_Name;
  SELECT IFNULL(SUM(GREATEST(b, 0)), 0) Assets, IFNULL(SUM(GREATEST(-b, 0)), 0) Liabilities FROM BS;
END$$
CREATE PROCEDURE GET_BALANCESHEET_REPORT_PRINT(p_CompId INT, p_RptType VARCHAR(50), p_YearId INT, p_Mnth INT, p_Date DATE,
  p_P_YearData INT)
  CALL GET_BALANCESHEET_REPORT(p_CompId, p_RptType, p_YearId, p_Mnth, p_Date, p_P_YearData)$$

-- Each ledger (of group GroupId when not 0) with its balances. RptType, RptType1, Mnth, P_YearData, pnlledger: not used.
CREATE PROCEDURE GET_LEDGER_REPORT(p_CompId INT, p_SearchParam TEXT, p_RptType1 VARCHAR(50), p_RptType VARCHAR(50),
  p_YearId INT, p_Mnth INT, p_GroupId INT, p_FromDateField DATE, p_ToDateField DATE, p_P_YearData INT, p_pnlledger INT)
BEGIN
  CALL Rpt_Entries(p_CompId, p_YearId, p_SearchParam);
  DELETE FROM E WHERE IFNULL(p_GroupId, 0) NOT IN (0, IFNULL(Group_Id, 0));
  CALL Rpt_Balances(p_FromDateField, p_ToDateField);
END$$
CREATE PROCEDURE GET_TRIAL_BAL_PRINT_REPORT(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Entries(p_CompId, NULL, p_SearchParam);
  CALL Rpt_Balances(p_FromDateField, p_ToDateField);
END$$
-- Each ledger's balances, then (unless OnlySummary is YES) its entries; all companies when MultyCompany is YES.
CREATE PROCEDURE GET_LEDGER_PRINT_REPORT(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT,
  p_OnlySummary VARCHAR(10), p_MultyCompany VARCHAR(10))
BEGIN
  CALL Rpt_Entries(IF(p_MultyCompany = 'YES', NULL, p_CompId), NULL, p_SearchParam);
  CALL Rpt_Balances(p_FromDateField, p_ToDateField);
  IF IFNULL(p_OnlySummary, '') <> 'YES' THEN
    SELECT e.Account_id, e.Account_Name, e.EDATE, e.Src, e.VNO, e.BOOKVNO, e.BILLNO, IFNULL(o.Account_Name, k.Book_Name)
      Particulars, e.Dr, e.Cr, e.COMPCODE FROM E e LEFT JOIN Acc_Ledger_Master o ON o.Account_id = e.Other_id
      LEFT JOIN Book_Setting k ON k.BOOKVNO = -e.Other_id
    WHERE e.Src <> 'O' AND e.EDATE BETWEEN p_FromDateField AND p_ToDateField ORDER BY e.Account_Name, e.EDATE, e.VNO;
  END IF;
END$$
-- The entries of DateField, a row per ledger touched.
CREATE PROCEDURE GET_DAYBOOK_REPORT(p_CompId INT, p_YearId INT, p_DateField DATE)
BEGIN
  CALL Rpt_Entries(p_CompId, p_YearId, NULL);
  SELECT Src, VNO, BOOKVNO, BILLNO, Account_id, Account_Name, Dr, Cr FROM E WHERE Src <> 'O' AND EDATE = p_DateField
    ORDER BY Src, VNO, Dr DESC;
END$$
-- The transactions (SALE, PURCHASE or any) of the company with their party's name; SearchParam a condition on M_Trans t
-- and Acc_Ledger_Master a. RptType, RptType1: not used.
CREATE PROCEDURE M_Trans_GetReport(p_SearchParam TEXT, p_RptType VARCHAR(50), p_RptType1 VARCHAR(50))
  EXECUTE IMMEDIATE CONCAT('SELECT t.*, a.Account_Name FROM M_Trans t LEFT JOIN Acc_Ledger_Master a ON a.Account_id = t.ACCODE
    WHERE 1=1 ', IFNULL(p_SearchParam, ''), ' ORDER BY t.EDATE, t.VNO')$$
-- Transactions whose lines' amounts do not add up to their GROSSAMT.
CREATE PROCEDURE ENTRYCHECK()
  SELECT t.VNO, t.BOOKVNO, t.BILLNO, t.EDATE, t.COMPCODE, t.YEARID, t.GROSSAMT, IFNULL(SUM(d.AMOUNT), 0) LineAmount
  FROM M_Trans t LEFT JOIN D_Trans d ON d.TRANVNO = t.VNO GROUP BY t.VNO HAVING LineAmount <> IFNULL(t.GROSSAMT, 0)$$
-- The lines of the transactions of the items and parties dated FromDateField to ToDateField.
CREATE PROCEDURE GET_ACCOUNTBOOK_REPORT(p_QualityField TEXT, p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE)
BEGIN
  CALL Rpt_Stock(NULL, NULL);
  SELECT VNO, BOOKVNO, Book_Type, EDATE, BILLNO, ACCODE, Party, QUALVNO, Item_Name, PCS, QTY, RATE, AMOUNT FROM S
  WHERE Src = 'T' AND Rpt_In(QUALVNO, p_QualityField) AND Rpt_In(ACCODE, p_partyField)
    AND EDATE BETWEEN p_FromDateField AND p_ToDateField ORDER BY EDATE, VNO, D_VNO;
END$$
-- The transactions of book BookNo (all when 0) of the parties dated FromDateField to ToDateField, paid as at RcvDateField.
CREATE PROCEDURE GET_BOOKDETAIL_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE, p_RcvDateField DATE,
  p_CompId INT, p_BookNo INT)
BEGIN
  CALL Rpt_Bills(p_CompId, p_RcvDateField);
  SELECT * FROM B WHERE IFNULL(p_BookNo, 0) IN (0, BOOKVNO) AND Rpt_In(ACCODE, p_partyField)
    AND EDATE BETWEEN p_FromDateField AND p_ToDateField ORDER BY EDATE, VNO;
END$$
-- Per cash or bank ledger (group named ...Cash... or ...Bank...) and month: money in (debit) and out (credit).
CREATE PROCEDURE GET_CASHBANK_FLOW_REPORT(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Entries(p_CompId, NULL, p_SearchParam);
  SELECT Account_id, Account_Name, DATE_FORMAT(EDATE, '%Y-%m') Month, SUM(Dr) Inflow, SUM(Cr) Outflow FROM E
  WHERE Group_Name REGEXP 'cash|bank' AND Src <> 'O' AND EDATE BETWEEN p_FromDateField AND p_ToDateField
  GROUP BY Account_id, Account_Name, Month ORDER BY Account_Name, Month;
END$$
-- Vouchers on the bank ledgers (group ...Bank..., or group GroupId when not 0) with their bank date (BRCDATE, NULL while
-- not cleared). RptType, RptType1, Mnth: not used.
CREATE PROCEDURE GET_BANK_RECONSILATION_REPORT(p_CompId INT, p_SearchParam TEXT, p_RptType1 VARCHAR(50),
  p_RptType VARCHAR(50), p_YearId INT, p_Mnth INT, p_GroupId INT, p_FromDateField DATE, p_ToDateField DATE)
BEGIN
  CALL Rpt_Entries(p_CompId, p_YearId, p_SearchParam);
  SELECT e.Account_id, e.Account_Name, e.EDATE, e.VNO, e.BILLNO, l.ChequeNo, l.BankName, e.Dr, e.Cr, DATE(l.BRCDATE) BRCDATE
  FROM E e JOIN M_Ledger l ON l.V_id = e.VNO WHERE e.Src = 'V' AND e.EDATE BETWEEN p_FromDateField AND p_ToDateField
    AND IF(IFNULL(p_GroupId, 0) = 0, e.Group_Name LIKE '%Bank%', e.Group_Id = p_GroupId) ORDER BY e.Account_Name, e.EDATE;
END$$
-- Each ledger's balance at ToDateField and its product: each amount (debit +) times its days to ToDateField, counted from
-- FromDateField for what came before; the interest at r% a year is Product * r / 36500.
CREATE PROCEDURE GET_LEDGER_INTEREST_REPORT(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Entries(p_CompId, NULL, p_SearchParam);
  SELECT Account_id, Account_Name, SUM(Dr - Cr) Balance,
    SUM((Dr - Cr) * DATEDIFF(p_ToDateField, GREATEST(EDATE, p_FromDateField))) Product
  FROM E WHERE EDATE <= p_ToDateField GROUP BY Account_id, Account_Name ORDER BY Account_Name;
END$$

-- SALE and PURCHASE bills (those marked to show: DISPLAYINOUTSTANDING) of the parties dated FromDateField to ToDateField
-- still pending as at RcvDateField, with Days
-- from the bill's (challan's when chkOdaysOnchlnDate = 1) date to CDAYSCALCDATE, those of at least Cdays days; then each
-- party's totals. RtnpartyField, LedgerField: not used.
CREATE PROCEDURE GET_OUTSTANDING_REPORT(p_partyField TEXT, p_RtnpartyField TEXT, p_LedgerField TEXT,
  p_FromDateField DATE, p_ToDateField DATE, p_RcvDateField DATE, p_CompId INT, p_chkOdaysOnchlnDate INT, p_Cdays INT,
  p_CDAYSCALCDATE DATE)
BEGIN
  CALL Rpt_Bills(p_CompId, p_RcvDateField);
  ALTER TABLE B ADD Days INT;
  UPDATE B SET Days = DATEDIFF(p_CDAYSCALCDATE, IF(p_chkOdaysOnchlnDate = 1, IFNULL(CHALDATE, EDATE), EDATE));
  DELETE FROM B WHERE IFNULL(Book_Type, '') NOT IN ('SALE', 'PURCHASE') OR Pending = 0 OR NOT DISPLAYINOUTSTANDING
    OR NOT Rpt_In(ACCODE, p_partyField) OR EDATE NOT BETWEEN p_FromDateField AND p_ToDateField OR Days < IFNULL(p_Cdays, 0);
  SELECT * FROM B ORDER BY Party, EDATE, VNO;
  SELECT ACCODE, Party, SUM(NETAMT) Amount, SUM(Received) Received, SUM(Pending) Pending FROM B GROUP BY ACCODE, Party
    ORDER BY Party;
END$$
-- Pending SALE and PURCHASE bills (marked to show) of the parties dated FromDateField to ToDateField, each with the vouchers paying part of it.
CREATE PROCEDURE GET_OUTSTANDING_DETAIL_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE)
BEGIN
  CALL Rpt_Bills(NULL, NULL);
  SELECT B.*, l.V_id, DATE(l.EDATE) RcvDate, dl.AMOUNT RcvAmount FROM B LEFT JOIN D_Ledger dl ON dl.BILLVNO = B.VNO
    LEFT JOIN M_Ledger l ON l.V_id = dl.V_id
  WHERE B.Book_Type IN ('SALE', 'PURCHASE') AND Pending <> 0 AND B.DISPLAYINOUTSTANDING AND Rpt_In(B.ACCODE, p_partyField)
    AND B.EDATE BETWEEN p_FromDateField AND p_ToDateField ORDER BY Party, B.EDATE, B.VNO;
END$$
-- Receipts (PayRecType 'R...') of the parties dated FromDateField to ToDateField, each with the bills it settled.
CREATE PROCEDURE GET_COLLECTION_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE)
  SELECT l.V_id, l.TRANVNO, DATE(l.EDATE) EDATE, l.ACCODE, a.Account_Name Party, l.AMOUNT, l.ChequeNo, dl.BILLVNO, dl.BILLNO,
    dl.AMOUNT BillAmount FROM M_Ledger l LEFT JOIN Acc_Ledger_Master a ON a.Account_id = l.ACCODE
    LEFT JOIN D_Ledger dl ON dl.V_id = l.V_id
  WHERE l.PayRecType LIKE 'R%' AND Rpt_In(l.ACCODE, p_partyField) AND DATE(l.EDATE) BETWEEN p_FromDateField AND p_ToDateField
  ORDER BY Party, EDATE, l.V_id$$
-- SALE and PURCHASE bills dated FromDateField to ToDateField of the brokers (BROKACCODE1) in partyField, each with its
-- brokerage, BROKARAGE % of GROSSAMT.
CREATE PROCEDURE GET_BROKERAGE_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE, p_BROKARAGE DECIMAL(18,3))
BEGIN
  CALL Rpt_Bills(NULL, NULL);
  SELECT B.BROKACCODE1, k.Account_Name Broker, VNO, B.Book_Type, EDATE, BILLNO, Party, GROSSAMT,
    ROUND(GROSSAMT * p_BROKARAGE / 100, 2) Brokerage FROM B JOIN Acc_Ledger_Master k ON k.Account_id = B.BROKACCODE1
  WHERE B.Book_Type IN ('SALE', 'PURCHASE') AND Rpt_In(B.BROKACCODE1, p_partyField)
    AND EDATE BETWEEN p_FromDateField AND p_ToDateField ORDER BY Broker, EDATE, VNO;
END$$
-- Per party, of the SALE and PURCHASE bills dated FromDateField to ToDateField: billed, received, pending, and pending
-- of bills over Cdays days old at ToDateField. SearchParam: a condition on B (ACCODE, BOOKVNO, ...). Rtype: not used.
CREATE PROCEDURE GET_CONSOLIDATED_REPORT(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_Rtype INT,
  p_Cdays DECIMAL(18,3))
BEGIN
  CALL Rpt_Bills(NULL, NULL);
  EXECUTE IMMEDIATE CONCAT('SELECT ACCODE, Party, SUM(NETAMT) Billed, SUM(Received) Received, SUM(Pending) Pending,
    SUM(IF(DATEDIFF(?, EDATE) > ?, Pending, 0)) Overdue FROM B WHERE Book_Type IN (''SALE'', ''PURCHASE'')
    AND EDATE BETWEEN ? AND ? ', IFNULL(p_SearchParam, ''), ' GROUP BY ACCODE, Party ORDER BY Party')
    USING p_ToDateField, IFNULL(p_Cdays, 0), p_FromDateField, p_ToDateField;
END$$
-- Per item, of the SALE and PURCHASE bills' lines of the parties dated FromDateField to ToDateField: sold, bought, and
-- sale less purchase.
CREATE PROCEDURE GET_SALE_MINUS_PURCHASE_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE)
BEGIN
  CALL Rpt_Stock(NULL, NULL);
  SELECT QUALVNO, Item_Name, SUM(OutQty) SaleQty, SUM(IF(Book_Type = 'SALE', AMOUNT, 0)) SaleAmount, SUM(InQty) PurchaseQty,
    SUM(IF(Book_Type = 'SALE', 0, AMOUNT)) PurchaseAmount, SUM(IF(Book_Type = 'SALE', AMOUNT, -AMOUNT)) Difference
  FROM S WHERE Book_Type IN ('SALE', 'PURCHASE') AND Rpt_In(ACCODE, p_partyField)
    AND EDATE BETWEEN p_FromDateField AND p_ToDateField GROUP BY QUALVNO, Item_Name ORDER BY Item_Name;
END$$
-- Per party, the TDS of the vouchers and bills (a sale's as PayRecType 'R', any other's 'P') dated FromDateField to
-- ToDateField whose PayRecType starts with PayRec: amount and TDS. JvpartyField, RType: not used.
CREATE PROCEDURE GET_PARTYWISE_TDS_REPORT(p_partyField TEXT, p_JvpartyField TEXT, p_FromDateField DATE, p_ToDateField DATE,
  p_RType VARCHAR(50), p_CompId INT, p_PayRec VARCHAR(10))
  SELECT x.ACCODE, a.Account_Name Party, a.PAN_No, SUM(x.AMOUNT) Amount, SUM(x.TDS) TDS FROM (
    SELECT ACCODE, AMOUNT, TDS, EDATE, COMPCODE, PayRecType FROM M_Ledger
    UNION ALL SELECT ACCODE, GROSSAMT, TDS, EDATE, t.COMPCODE, IF(Book_Type LIKE 'SALE%', 'R', 'P') FROM M_Trans t
      LEFT JOIN Book_Setting b ON b.BOOKVNO = t.BOOKVNO) x LEFT JOIN Acc_Ledger_Master a ON a.Account_id = x.ACCODE
  WHERE x.TDS <> 0 AND x.COMPCODE = p_CompId AND x.PayRecType LIKE CONCAT(IFNULL(p_PayRec, ''), '%')
    AND Rpt_In(x.ACCODE, p_partyField) AND DATE(x.EDATE) BETWEEN p_FromDateField AND p_ToDateField
  GROUP BY x.ACCODE, Party, a.PAN_No ORDER BY Party$$
-- No table holds a TCS amount: per party marked TCS, its SALE bills (PURCHASE when PayRec starts with P) dated
-- FromDateField to ToDateField, the amount TCS is reckoned on. RType: not used.
CREATE PROCEDURE GET_PARTYWISE_TCS_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE, p_RType VARCHAR(50),
  p_CompId INT, p_PayRec VARCHAR(10))
BEGIN
  CALL Rpt_Bills(p_CompId, NULL);
  SELECT ACCODE, Party, a.PAN_No, COUNT(*) Bills, SUM(NETAMT) Amount FROM B JOIN Acc_Ledger_Master a
    ON a.Account_id = B.ACCODE AND a.TCS = 1
  WHERE B.Book_Type = IF(p_PayRec LIKE 'P%', 'PURCHASE', 'SALE') AND Rpt_In(ACCODE, p_partyField)
    AND EDATE BETWEEN p_FromDateField AND p_ToDateField GROUP BY ACCODE, Party, a.PAN_No ORDER BY Party;
END$$

-- Each item's (QualityId's when not 0) stock at ToDateField: in, out and closing.
CREATE PROCEDURE GET_STOCK(p_QualityId INT, p_CompId INT, p_ToDateField DATE)
BEGIN
  CALL Rpt_Stock(p_CompId, NULL);
  SELECT QUALVNO, Item_Name, SUM(InQty) InQty, SUM(OutQty) OutQty, SUM(InQty - OutQty) Closing FROM S
  WHERE EDATE <= p_ToDateField AND IFNULL(p_QualityId, 0) IN (0, QUALVNO) GROUP BY QUALVNO, Item_Name ORDER BY Item_Name;
END$$
-- Per item: opening before FromDateField, in and out to ToDateField, closing.
CREATE PROCEDURE GET_STOCK_PRINT(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Stock(p_CompId, p_SearchParam);
  SELECT QUALVNO, Item_Name, SUM(IF(EDATE < p_FromDateField, InQty - OutQty, 0)) Opening,
    SUM(IF(EDATE < p_FromDateField, 0, InQty)) InQty, SUM(IF(EDATE < p_FromDateField, 0, OutQty)) OutQty,
    SUM(InQty - OutQty) Closing FROM S WHERE EDATE <= p_ToDateField GROUP BY QUALVNO, Item_Name ORDER BY Item_Name;
END$$
-- GET_STOCK_PRINT per item, colour, design and size.
CREATE PROCEDURE GET_STOCK_PARAMETER_WISE(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Stock(p_CompId, p_SearchParam);
  SELECT QUALVNO, Item_Name, COLOVNO, DESIGNVNO, SIZEVNO, SUM(IF(EDATE < p_FromDateField, InQty - OutQty, 0)) Opening,
    SUM(IF(EDATE < p_FromDateField, 0, InQty)) InQty, SUM(IF(EDATE < p_FromDateField, 0, OutQty)) OutQty,
    SUM(InQty - OutQty) Closing FROM S WHERE EDATE <= p_ToDateField
  GROUP BY QUALVNO, Item_Name, COLOVNO, DESIGNVNO, SIZEVNO ORDER BY Item_Name, COLOVNO, DESIGNVNO, SIZEVNO;
END$$
-- The closing stock at p_To of each item of S (and colour and size when p_CS = 1) in temporary table F, valued first in
-- first out: at the rates of the latest lines that brought it in.
CREATE PROCEDURE Rpt_Fifo(p_To DATE, p_CS INT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS F;
  CREATE TEMPORARY TABLE F AS SELECT QUALVNO, Item_Name, c COLOVNO, z SIZEVNO, Closing,
    ROUND(SUM(LEAST(InQty, GREATEST(Closing - Cum + InQty, 0)) * RATE), 2) Value
  FROM (SELECT y.*, SUM(InQty - OutQty) OVER (PARTITION BY QUALVNO, c, z) Closing, SUM(InQty) OVER (PARTITION BY
      QUALVNO, c, z ORDER BY EDATE DESC, D_VNO DESC ROWS UNBOUNDED PRECEDING) Cum
    FROM (SELECT S.*, IF(p_CS, COLOVNO, 0) c, IF(p_CS, SIZEVNO, 0) z FROM S WHERE EDATE <= p_To) y) x
  WHERE InQty > 0 GROUP BY QUALVNO, Item_Name, c, z, Closing;
END$$
CREATE PROCEDURE GET_STOCK_FIFO(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Stock(p_CompId, p_SearchParam);
  CALL Rpt_Fifo(p_ToDateField, 0);
  SELECT QUALVNO, Item_Name, Closing, Value FROM F ORDER BY Item_Name;
END$$
CREATE PROCEDURE GET_STOCK_FIFO_COLOR_SIZE(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Stock(p_CompId, p_SearchParam);
  CALL Rpt_Fifo(p_ToDateField, 1);
  SELECT * FROM F ORDER BY Item_Name, COLOVNO, SIZEVNO;
END$$
-- The lines of S dated p_From to p_To, each with its item's running stock.
CREATE PROCEDURE Rpt_StockLedger(p_From DATE, p_To DATE)
  SELECT * FROM (SELECT QUALVNO, Item_Name, EDATE, VNO, BILLNO, Party, InQty, OutQty, SUM(InQty - OutQty)
    OVER (PARTITION BY QUALVNO ORDER BY EDATE, D_VNO ROWS UNBOUNDED PRECEDING) Balance, D_VNO FROM S WHERE EDATE <= p_To) x
  WHERE EDATE >= p_From ORDER BY Item_Name, EDATE, D_VNO$$
CREATE PROCEDURE GET_STOCK_PRINT_LEDGER(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Stock(p_CompId, p_SearchParam);
  CALL Rpt_StockLedger(p_FromDateField, p_ToDateField);
END$$
-- Item QualityId's (every item's when 0) stock ledger. RptType1: not used.
CREATE PROCEDURE GET_LEDGERSTOCK_REPORT(p_QualityId INT, p_CompId INT, p_RptType1 VARCHAR(50), p_FromDateField DATE,
  p_ToDateField DATE)
BEGIN
  CALL Rpt_Stock(p_CompId, NULL);
  DELETE FROM S WHERE IFNULL(p_QualityId, 0) NOT IN (0, QUALVNO);
  CALL Rpt_StockLedger(p_FromDateField, p_ToDateField);
END$$
-- Per item and party: in and out from FromDateField to ToDateField.
CREATE PROCEDURE GET_STOCK_PRINT_LEDGER_PARTY(p_SearchParam TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT)
BEGIN
  CALL Rpt_Stock(p_CompId, p_SearchParam);
  SELECT QUALVNO, Item_Name, ACCODE, Party, SUM(InQty) InQty, SUM(OutQty) OutQty FROM S
  WHERE Src = 'T' AND EDATE BETWEEN p_FromDateField AND p_ToDateField GROUP BY QUALVNO, Item_Name, ACCODE, Party
  ORDER BY Item_Name, Party;
END$$
-- Lines of book p_Book (any when 0) of the parties and items dated p_From to p_To in temporary table A, each with the
-- quantity of the lines entered against it (AGDVNO) in Used.
CREATE PROCEDURE Rpt_Against(p_CompId INT, p_partyField TEXT, p_QualityField TEXT, p_From DATE, p_To DATE, p_Book INT)
BEGIN
  CALL Rpt_Stock(p_CompId, NULL);
  DROP TEMPORARY TABLE IF EXISTS A;
  CREATE TEMPORARY TABLE A AS SELECT VNO, D_VNO, BOOKVNO, EDATE, BILLNO, ACCODE, Party, QUALVNO, Item_Name, QTY,
    (SELECT IFNULL(SUM(u.QTY), 0) FROM D_Trans u WHERE u.AGDVNO = S.D_VNO) Used FROM S
  WHERE Src = 'T' AND IFNULL(p_Book, 0) IN (0, BOOKVNO) AND Rpt_In(ACCODE, p_partyField) AND Rpt_In(QUALVNO, p_QualityField)
    AND EDATE BETWEEN p_From AND p_To;
END$$
-- Each line of book BOOKNO with what was entered against it and the balance left.
CREATE PROCEDURE GET_BILLWISESTOCK_REPORT(p_partyField TEXT, p_QualityField TEXT, p_FromDateField DATE, p_ToDateField DATE,
  p_CompId INT, p_BOOKNO INT)
BEGIN
  CALL Rpt_Against(p_CompId, p_partyField, p_QualityField, p_FromDateField, p_ToDateField, p_BOOKNO);
  SELECT *, QTY - Used Balance FROM A ORDER BY EDATE, VNO, D_VNO;
END$$
-- Each line of book BOOKNO that lines were entered against: quantity sent, received back and the shortage.
CREATE PROCEDURE GET_SHORTAGE_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE, p_CompId INT, p_BOOKNO INT)
BEGIN
  CALL Rpt_Against(p_CompId, p_partyField, NULL, p_FromDateField, p_ToDateField, p_BOOKNO);
  SELECT *, QTY - Used Shortage, ROUND((QTY - Used) * 100 / QTY, 2) ShortagePer FROM A WHERE Used > 0
    ORDER BY EDATE, VNO, D_VNO;
END$$
-- Lines of item QUALITYVNO (colour COLORVNO when not 0) of book AGBVNO and transaction AGVNO (any when 0) with what the
-- lines of transactions other than VNO took against them, those with some left. BOOKTYPE, BVNO: not used.
CREATE PROCEDURE Get_SUBDETAILSTOCK(p_QUALITYVNO INT, p_COLORVNO INT, p_BOOKTYPE VARCHAR(50), p_CompId INT, p_VNO INT,
  p_AGBVNO INT, p_BVNO INT, p_AGVNO INT)
  SELECT *, QTY - Used Balance FROM (SELECT t.VNO, t.BOOKVNO, DATE(t.EDATE) EDATE, t.BILLNO, t.ACCODE, d.D_VNO, d.SRNO,
    d.QUALVNO, d.COLOVNO, d.DESIGNVNO, d.SIZEVNO, d.PCS, d.QTY, d.RATE, (SELECT IFNULL(SUM(u.QTY), 0) FROM D_Trans u
      WHERE u.AGDVNO = d.D_VNO AND u.TRANVNO <> IFNULL(p_VNO, 0)) Used
    FROM M_Trans t JOIN D_Trans d ON d.TRANVNO = t.VNO WHERE t.COMPCODE = p_CompId AND d.QUALVNO = p_QUALITYVNO
      AND IFNULL(p_COLORVNO, 0) IN (0, d.COLOVNO) AND IFNULL(p_AGBVNO, 0) IN (0, t.BOOKVNO) AND IFNULL(p_AGVNO, 0) IN (0, t.VNO)) x
  WHERE QTY > Used ORDER BY EDATE, VNO, SRNO$$
-- Takas (D_Trans_Qnty) of item QUALITYVNO in stock: per taka number, what came in less what went out (Rpt_Out),
-- transaction VNO (the one being entered) left out.
CREATE PROCEDURE Get_WeavingTakaStock(p_QUALITYVNO INT, p_VNO INT)
  SELECT q.TAKANO, SUM(IF(Rpt_Out(b.Book_Type), -q.PCS, q.PCS)) StockPcs, SUM(IF(Rpt_Out(b.Book_Type), -q.QTY, q.QTY)) StockQty
  FROM D_Trans_Qnty q JOIN D_Trans d ON d.TRANVNO = q.TRANVNO AND d.SRNO = q.SRNO JOIN M_Trans t ON t.VNO = q.TRANVNO
    JOIN Book_Setting b ON b.BOOKVNO = t.BOOKVNO
  WHERE d.QUALVNO = p_QUALITYVNO AND t.VNO <> IFNULL(p_VNO, 0) AND Rpt_Out(b.Book_Type) IS NOT NULL
  GROUP BY q.TAKANO HAVING StockQty > 0 ORDER BY q.TAKANO$$

-- GST of the bills in S of type p_Type (SALE or PURCHASE; both when NULL) dated p_From to p_To, of the parties, per bill
-- and rate: B2B bills (the party has a GSTIN) when p_B2B = 1, the others when 0, all when NULL.
CREATE PROCEDURE Rpt_GstBills(p_From DATE, p_To DATE, p_Type VARCHAR(30), p_B2B INT, p_partyField TEXT)
  SELECT Book_Type, VNO, EDATE, BILLNO, ACCODE, Party, GST_TIN_NO, GSTP, SUM(AMOUNT) Taxable, SUM(CGST) CGST, SUM(SGST) SGST,
    SUM(IGST) IGST, SUM(CESS) CESS FROM S
  WHERE Book_Type IN (IFNULL(p_Type, 'SALE'), IFNULL(p_Type, 'PURCHASE')) AND EDATE BETWEEN p_From AND p_To
    AND IFNULL(p_B2B = (IFNULL(GST_TIN_NO, '') <> ''), 1) AND Rpt_In(ACCODE, p_partyField)
  GROUP BY Book_Type, VNO, EDATE, BILLNO, ACCODE, Party, GST_TIN_NO, GSTP ORDER BY EDATE, VNO, GSTP$$
-- Per HSN code (p_HSN's only when not empty) and rate of the p_Type bills' lines in S dated p_From to p_To.
CREATE PROCEDURE Rpt_GstHsn(p_From DATE, p_To DATE, p_Type VARCHAR(30), p_HSN VARCHAR(50))
  SELECT HSN_No, GSTP, SUM(QTY) QTY, SUM(AMOUNT) Taxable, SUM(CGST) CGST, SUM(SGST) SGST, SUM(IGST) IGST, SUM(CESS) CESS
  FROM S WHERE Book_Type = p_Type AND EDATE BETWEEN p_From AND p_To AND IFNULL(p_HSN, '') IN ('', HSN_No)
  GROUP BY HSN_No, GSTP ORDER BY HSN_No, GSTP$$
-- Per kind (B2B: the party has a GSTIN; B2C) of the p_Type bills in S dated p_From to p_To: bills, taxable value, taxes.
CREATE PROCEDURE Rpt_GstSum(p_From DATE, p_To DATE, p_Type VARCHAR(30))
  SELECT IF(IFNULL(GST_TIN_NO, '') <> '', 'B2B', 'B2C') Kind, COUNT(DISTINCT VNO) Bills, SUM(AMOUNT) Taxable, SUM(CGST) CGST,
    SUM(SGST) SGST, SUM(IGST) IGST, SUM(CESS) CESS FROM S WHERE Book_Type = p_Type AND EDATE BETWEEN p_From AND p_To
  GROUP BY Kind ORDER BY Kind$$
-- Per bill type and rate of the lines of year YearId dated FromDateField to ToDateField (of book BookVNo and location
-- Location only when not 0): taxable value and taxes. RptType1, GSTTYPE: not used.
CREATE PROCEDURE GET_GST_SUMMARY_REPORT(p_CompId INT, p_YearId INT, p_FromDateField DATE, p_ToDateField DATE,
  p_RptType1 VARCHAR(50), p_BookVNo INT, p_GSTTYPE VARCHAR(50), p_Location VARCHAR(50))
BEGIN
  CALL Rpt_Stock(p_CompId, NULL);
  SELECT Book_Type, GSTP, SUM(AMOUNT) Taxable, SUM(CGST) CGST, SUM(SGST) SGST, SUM(IGST) IGST, SUM(CESS) CESS FROM S
  WHERE Book_Type IN ('SALE', 'PURCHASE') AND YEARID = p_YearId AND EDATE BETWEEN p_FromDateField AND p_ToDateField
    AND IFNULL(p_BookVNo, 0) IN (0, BOOKVNO) AND IFNULL(p_Location, '') IN ('', '0', LOCATVNO)
  GROUP BY Book_Type, GSTP ORDER BY Book_Type, GSTP;
END$$
-- RT: not used.
CREATE PROCEDURE GET_BILLWISEGSTDETAIL_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE, p_RT INT)
BEGIN
  CALL Rpt_Stock(NULL, NULL);
  CALL Rpt_GstBills(p_FromDateField, p_ToDateField, NULL, NULL, p_partyField);
END$$
-- Per month and bill type (SALE, PURCHASE) of the parties' bills dated FromDateField to ToDateField. RT: not used.
CREATE PROCEDURE GET_GSTR9_REPORT(p_partyField TEXT, p_FromDateField DATE, p_ToDateField DATE, p_RT INT)
BEGIN
  CALL Rpt_Stock(NULL, NULL);
  SELECT DATE_FORMAT(EDATE, '%Y-%m') Month, Book_Type, SUM(AMOUNT) Taxable, SUM(CGST) CGST, SUM(SGST) SGST, SUM(IGST) IGST,
    SUM(CESS) CESS FROM S WHERE Book_Type IN ('SALE', 'PURCHASE') AND Rpt_In(ACCODE, p_partyField)
    AND EDATE BETWEEN p_FromDateField AND p_ToDateField GROUP BY Month, Book_Type ORDER BY Month, Book_Type;
END$$
CREATE PROCEDURE GET_GSTR1SUMMARY_REPORT(p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  CALL Rpt_GstSum(p_FROMDATE, p_TODATE, 'SALE');
END$$
CREATE PROCEDURE GET_GSTR2SUMMARY_REPORT(p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  CALL Rpt_GstSum(p_FROMDATE, p_TODATE, 'PURCHASE');
END$$
-- Type B2B or B2C: those sale bills per rate; HSN: per HSN code (HSNNO's only when not empty); any other: every sale bill.
CREATE PROCEDURE GET_GSTR1DETAIL_REPORT(p_Type VARCHAR(20), p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE, p_HSNNO VARCHAR(50))
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  IF p_Type = 'HSN' THEN CALL Rpt_GstHsn(p_FROMDATE, p_TODATE, 'SALE', p_HSNNO);
  ELSE CALL Rpt_GstBills(p_FROMDATE, p_TODATE, 'SALE', CASE p_Type WHEN 'B2B' THEN 1 WHEN 'B2C' THEN 0 END, NULL);
  END IF;
END$$
-- Sheets B2B, B2C (sale bills per rate) and HSN. hsnwise: not used.
CREATE PROCEDURE GET_GSTR1_EXCEL(p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE, p_hsnwise INT)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  CALL Rpt_GstBills(p_FROMDATE, p_TODATE, 'SALE', 1, NULL);
  CALL Rpt_GstBills(p_FROMDATE, p_TODATE, 'SALE', 0, NULL);
  CALL Rpt_GstHsn(p_FROMDATE, p_TODATE, 'SALE', NULL);
END$$
-- Sheets B2B (purchase bills per rate) and HSN.
CREATE PROCEDURE GET_GSTR2_EXCEL(p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  CALL Rpt_GstBills(p_FROMDATE, p_TODATE, 'PURCHASE', 1, NULL);
  CALL Rpt_GstHsn(p_FROMDATE, p_TODATE, 'PURCHASE', NULL);
END$$
-- The outward supplies (SALE bills) of year YEARID, then the input tax of its PURCHASE bills and of vouchers with GST.
CREATE PROCEDURE GET_GSTR3B(p_COMPID INT, p_YEARID INT, p_FROMDATE DATE, p_TODATE DATE)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  DELETE FROM S WHERE IFNULL(YEARID, 0) <> p_YEARID OR EDATE NOT BETWEEN p_FROMDATE AND p_TODATE;
  SELECT IFNULL(SUM(AMOUNT), 0) Taxable, IFNULL(SUM(CGST), 0) CGST, IFNULL(SUM(SGST), 0) SGST, IFNULL(SUM(IGST), 0) IGST,
    IFNULL(SUM(CESS), 0) CESS FROM S WHERE Book_Type = 'SALE';
  SELECT Src, SUM(CGST) CGST, SUM(SGST) SGST, SUM(IGST) IGST, SUM(CESS) CESS FROM (
    SELECT 'Purchases' Src, CGST, SGST, IGST, CESS FROM S WHERE Book_Type = 'PURCHASE'
    UNION ALL SELECT 'Vouchers', CGST, SGST, IGST, 0 FROM M_Ledger WHERE COMPCODE = p_COMPID AND YEARID = p_YEARID
      AND DATE(EDATE) BETWEEN p_FROMDATE AND p_TODATE AND IFNULL(CGST, 0) + IFNULL(SGST, 0) + IFNULL(IGST, 0) <> 0) x
  GROUP BY Src ORDER BY Src;
END$$
-- Purchase bills of company COMPID from month FMonth/FYear to TMonth/TYear against the return's rows in dtData (the
-- columns of Insert_GSTR2's: RMONTH, RYEAR, GST_NO, Invoice_No, Invoice_Date, TaxValue, SGST, CGST, IGST, CESS, VALUE),
-- matched on GSTIN and invoice number. Status: Matched, Mismatch (taxable values more than DiffAmt apart, or dates apart
-- when datecmpr = 1), Not in return, Not in books.
CREATE PROCEDURE GET_GSTR2DETAIL_REPORT(p_FMonth INT, p_COMPID INT, p_FYear INT, p_TMonth INT, p_TYear INT,
  p_dtData LONGTEXT, p_DiffAmt DECIMAL(18,2), p_datecmpr INT)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  DROP TEMPORARY TABLE IF EXISTS G, R, X;
  CREATE TEMPORARY TABLE G AS SELECT VNO, BILLNO, EDATE, Party, GST_TIN_NO, SUM(AMOUNT) Taxable, SUM(IGST) IGST,
    SUM(CGST) CGST, SUM(SGST) SGST, SUM(CESS) CESS FROM S WHERE Book_Type = 'PURCHASE'
    AND EXTRACT(YEAR_MONTH FROM EDATE) BETWEEN p_FYear * 100 + p_FMonth AND p_TYear * 100 + p_TMonth
    GROUP BY VNO, BILLNO, EDATE, Party, GST_TIN_NO;
  CREATE TEMPORARY TABLE R AS SELECT * FROM JSON_TABLE(IFNULL(p_dtData, '[]'), '$[*]' COLUMNS (GST_NO VARCHAR(50) PATH '$[2]',
    Invoice_No VARCHAR(50) PATH '$[3]', Invoice_Date DATETIME PATH '$[4]', TaxValue DECIMAL(18,2) PATH '$[5]',
    R_SGST DECIMAL(18,2) PATH '$[6]', R_CGST DECIMAL(18,2) PATH '$[7]', R_IGST DECIMAL(18,2) PATH '$[8]',
    R_CESS DECIMAL(18,2) PATH '$[9]', R_VALUE DECIMAL(18,2) PATH '$[10]')) j;
  CREATE TEMPORARY TABLE X AS SELECT G.*, R.*, CAST('Not in books' AS CHAR(20)) Status FROM R LEFT JOIN G
    ON R.GST_NO = G.GST_TIN_NO AND R.Invoice_No = G.BILLNO WHERE G.VNO IS NULL;
  INSERT INTO X SELECT G.*, R.*, CASE WHEN R.GST_NO IS NULL THEN 'Not in return' WHEN ABS(Taxable - TaxValue) >
      IFNULL(p_DiffAmt, 0) OR (p_datecmpr = 1 AND EDATE <> DATE(Invoice_Date)) THEN 'Mismatch' ELSE 'Matched' END
    FROM G LEFT JOIN R ON R.GST_NO = G.GST_TIN_NO AND R.Invoice_No = G.BILLNO;
  SELECT * FROM X ORDER BY Status, GST_NO, Invoice_No, BILLNO;
END$$
-- Purchase bills of party ACCODE (every party when 0) dated FROMDATE to TODATE with the return's row reconciled with each
-- (M_GSTR2.VNO) and when (RCDATE).
CREATE PROCEDURE GET_GSTR2RECDETAIL_REPORT(p_ACCODE INT, p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE)
  SELECT t.VNO, DATE(t.EDATE) EDATE, t.BILLNO, t.ACCODE, a.Account_Name Party, a.GST_TIN_NO, t.GROSSAMT, t.NETAMT,
    g.GST_NO, g.Invoice_No, g.TaxValue, DATE(g.RCDATE) RCDATE FROM M_Trans t JOIN Book_Setting b ON b.BOOKVNO = t.BOOKVNO
    LEFT JOIN Acc_Ledger_Master a ON a.Account_id = t.ACCODE LEFT JOIN M_GSTR2 g ON g.VNO = t.VNO AND g.COMPID = t.COMPCODE
  WHERE b.Book_Type = 'PURCHASE' AND t.COMPCODE = p_COMPID AND IFNULL(p_ACCODE, 0) IN (0, t.ACCODE)
    AND DATE(t.EDATE) BETWEEN p_FROMDATE AND p_TODATE ORDER BY Party, t.EDATE, t.VNO$$
-- Per party of the purchase bills dated FROMDATE to TODATE: bills, taxable value, taxes and the bills reconciled.
CREATE PROCEDURE GET_GSTR2RECSUMMARY_REPORT(p_COMPID INT, p_FROMDATE DATE, p_TODATE DATE)
BEGIN
  CALL Rpt_Stock(p_COMPID, NULL);
  SELECT ACCODE, Party, GST_TIN_NO, COUNT(DISTINCT VNO) Bills, SUM(AMOUNT) Taxable, SUM(CGST) CGST, SUM(SGST) SGST,
    SUM(IGST) IGST, SUM(CESS) CESS, COUNT(DISTINCT IF(EXISTS (SELECT 1 FROM M_GSTR2 g WHERE g.VNO = S.VNO), VNO, NULL))
    Reconciled FROM S WHERE Book_Type = 'PURCHASE' AND EDATE BETWEEN p_FROMDATE AND p_TODATE
  GROUP BY ACCODE, Party, GST_TIN_NO ORDER BY Party;
END$$
DELIMITER ;
