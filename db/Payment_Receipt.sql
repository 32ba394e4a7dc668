-- Vouchers (Payment_Receipt.Insert): V_id the id, TRANVNO the voucher number (V_NO); COMPCODE, YEARID, CBY from
-- the session, MBY from Update; BRCDATE the bank reconciliation date, DISPLAYINOUTSTANDING shows it in outstanding.
CREATE TABLE M_Ledger (
  V_id INT AUTO_INCREMENT PRIMARY KEY, PayRecType VARCHAR(10), EDATE DATETIME, BOOKVNO INT, CashBankCode INT, ACCODE INT,
  AMOUNT DECIMAL(18,2), TDSP DECIMAL(18,3), TDS DECIMAL(18,2), SGSTP DECIMAL(18,3), SGST DECIMAL(18,2),
  CGSTP DECIMAL(18,3), CGST DECIMAL(18,2), IGSTP DECIMAL(18,3), IGST DECIMAL(18,2), RCM TINYINT(1),
  ChequeNo VARCHAR(50), BankName VARCHAR(200), Remark1 VARCHAR(500), Remark2 VARCHAR(500), Remark3 VARCHAR(500),
  TRANVNO INT, COMPCODE INT, YEARID INT, CBY INT, MBY INT, BRCDATE DATETIME, DISPLAYINOUTSTANDING TINYINT(1) DEFAULT 1);
-- Bills a voucher settles (D_Ledger.V_id = M_Ledger.V_id). _Dt_Detail columns in order:
-- BILLVNO (M_Trans.VNO of the bill, 0 for an opening bill), BILLNO, AMOUNT.
CREATE TABLE D_Ledger (
  DL_Id INT AUTO_INCREMENT PRIMARY KEY, V_id INT, BILLVNO INT, BILLNO VARCHAR(50), AMOUNT DECIMAL(18,2));

DELIMITER $$
CREATE PROCEDURE D_Ledger_Save(p_V_id INT, p_Dt_Detail LONGTEXT)
BEGIN
  DELETE FROM D_Ledger WHERE V_id = p_V_id;
  INSERT INTO D_Ledger (V_id, BILLVNO, BILLNO, AMOUNT) SELECT p_V_id, d.* FROM JSON_TABLE(IFNULL(p_Dt_Detail, '[]'), '$[*]'
    COLUMNS (BILLVNO INT PATH '$[0]', BILLNO VARCHAR(50) PATH '$[1]', AMOUNT DECIMAL(18,2) PATH '$[2]')) d;
END$$
CREATE PROCEDURE M_Ledger_Insert(INOUT p_RetVal BIGINT, p_PayRecType VARCHAR(10), p_EDATE DATETIME, p_BOOKVNO INT,
  p_CashBankCode INT, p_ACCODE INT, p_AMOUNT DECIMAL(18,2), p_TDSP DECIMAL(18,3), p_TDS DECIMAL(18,2), p_SGSTP DECIMAL(18,3),
  p_SGST DECIMAL(18,2), p_CGSTP DECIMAL(18,3), p_CGST DECIMAL(18,2), p_IGSTP DECIMAL(18,3), p_IGST DECIMAL(18,2),
  p_RCM TINYINT(1), p_ChequeNo VARCHAR(50), p_BankName VARCHAR(200), p_Remark1 VARCHAR(500), p_Remark2 VARCHAR(500),
  p_Remark3 VARCHAR(500), p_TRANVNO INT, p_COMPCODE INT, p_YEARID INT, p_Dt_Detail LONGTEXT, p_CBY INT)
BEGIN
  INSERT INTO M_Ledger (PayRecType, EDATE, BOOKVNO, CashBankCode, ACCODE, AMOUNT, TDSP, TDS, SGSTP, SGST, CGSTP, CGST,
    IGSTP, IGST, RCM, ChequeNo, BankName, Remark1, Remark2, Remark3, TRANVNO, COMPCODE, YEARID, CBY)
  VALUES (p_PayRecType, p_EDATE, p_BOOKVNO, p_CashBankCode, p_ACCODE, p_AMOUNT, p_TDSP, p_TDS, p_SGSTP, p_SGST, p_CGSTP,
    p_CGST, p_IGSTP, p_IGST, p_RCM, p_ChequeNo, p_BankName, p_Remark1, p_Remark2, p_Remark3, p_TRANVNO, p_COMPCODE,
    p_YEARID, p_CBY);
  SET p_RetVal = LAST_INSERT_ID();
  CALL D_Ledger_Save(p_RetVal, p_Dt_Detail);
END$$
-- p_VNO is the voucher's V_id.
CREATE PROCEDURE M_Ledger_Update(INOUT p_RetVal BIGINT, p_VNO INT, p_PayRecType VARCHAR(10), p_EDATE DATETIME,
  p_BOOKVNO INT, p_CashBankCode INT, p_ACCODE INT, p_AMOUNT DECIMAL(18,2), p_TDSP DECIMAL(18,3), p_TDS DECIMAL(18,2),
  p_SGSTP DECIMAL(18,3), p_SGST DECIMAL(18,2), p_CGSTP DECIMAL(18,3), p_CGST DECIMAL(18,2), p_IGSTP DECIMAL(18,3),
  p_IGST DECIMAL(18,2), p_RCM TINYINT(1), p_ChequeNo VARCHAR(50), p_BankName VARCHAR(200), p_Remark1 VARCHAR(500),
  p_Remark2 VARCHAR(500), p_Remark3 VARCHAR(500), p_TRANVNO INT, p_COMPCODE INT, p_YEARID INT, p_Dt_Detail LONGTEXT,
  p_MBY INT)
BEGIN
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Ledger WHERE V_id = p_VNO), p_VNO, 0);
  IF p_RetVal > 0 THEN
    UPDATE M_Ledger SET PayRecType = p_PayRecType, EDATE = p_EDATE, BOOKVNO = p_BOOKVNO, CashBankCode = p_CashBankCode,
      ACCODE = p_ACCODE, AMOUNT = p_AMOUNT, TDSP = p_TDSP, TDS = p_TDS, SGSTP = p_SGSTP, SGST = p_SGST, CGSTP = p_CGSTP,
      CGST = p_CGST, IGSTP = p_IGSTP, IGST = p_IGST, RCM = p_RCM, ChequeNo = p_ChequeNo, BankName = p_BankName,
      Remark1 = p_Remark1, Remark2 = p_Remark2, Remark3 = p_Remark3, TRANVNO = p_TRANVNO, COMPCODE = p_COMPCODE,
      YEARID = p_YEARID, MBY = p_MBY WHERE V_id = p_VNO;
    CALL D_Ledger_Save(p_VNO, p_Dt_Detail);
  END IF;
END$$
CREATE PROCEDURE M_Ledger_Delete(INOUT p_RetVal BIGINT, p_VNO INT)
BEGIN
  DELETE FROM D_Ledger WHERE V_id = p_VNO;
  DELETE FROM M_Ledger WHERE V_id = p_VNO;
  SET p_RetVal = ROW_COUNT();
END$$
-- The vouchers and the bills they settle.
CREATE PROCEDURE Payment_Receipt_Master(p_SearchParam TEXT)
BEGIN
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Ledger WHERE 1=1 ', IFNULL(p_SearchParam, ''), ' ORDER BY V_id');
  EXECUTE IMMEDIATE CONCAT('SELECT D_Ledger.* FROM D_Ledger JOIN M_Ledger ON M_Ledger.V_id = D_Ledger.V_id WHERE 1=1 ',
    IFNULL(p_SearchParam, ''), ' ORDER BY D_Ledger.DL_Id');
END$$
CREATE PROCEDURE M_Ledger_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT M_Ledger.*, p.Account_Name PartyName, c.Account_Name CashBankName FROM M_Ledger
    LEFT JOIN Acc_Ledger_Master p ON p.Account_id = M_Ledger.ACCODE LEFT JOIN Acc_Ledger_Master c ON c.Account_id = M_Ledger.CashBankCode
    WHERE 1=1 ', IFNULL(p_SearchParam, ''), ' ORDER BY M_Ledger.EDATE, M_Ledger.TRANVNO')$$
-- The last ten vouchers entered, newest first.
CREATE PROCEDURE M_Ledger_RecentEntry(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT M_Ledger.*, p.Account_Name PartyName FROM M_Ledger
    LEFT JOIN Acc_Ledger_Master p ON p.Account_id = M_Ledger.ACCODE WHERE 1=1 ', IFNULL(p_SearchParam, ''),
    ' ORDER BY M_Ledger.V_id DESC LIMIT 10')$$
-- The vouchers with their parties, then the bills they settle.
CREATE PROCEDURE GetVoucherPrint(p_SearchParam TEXT)
BEGIN
  EXECUTE IMMEDIATE CONCAT('SELECT M_Ledger.*, p.Account_Name PartyName, p.Address1, p.Address2, p.GST_TIN_NO,
    c.Account_Name CashBankName FROM M_Ledger LEFT JOIN Acc_Ledger_Master p ON p.Account_id = M_Ledger.ACCODE
    LEFT JOIN Acc_Ledger_Master c ON c.Account_id = M_Ledger.CashBankCode WHERE 1=1 ', IFNULL(p_SearchParam, ''),
    ' ORDER BY M_Ledger.EDATE, M_Ledger.TRANVNO');
  EXECUTE IMMEDIATE CONCAT('SELECT D_Ledger.*, t.EDATE BILLDATE, t.NETAMT BILLAMT FROM D_Ledger
    JOIN M_Ledger ON M_Ledger.V_id = D_Ledger.V_id LEFT JOIN M_Trans t ON t.VNO = D_Ledger.BILLVNO WHERE 1=1 ',
    IFNULL(p_SearchParam, ''), ' ORDER BY D_Ledger.DL_Id');
END$$
CREATE PROCEDURE Get_M_Ledger_VoucherNo(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT IFNULL(MAX(TRANVNO), 0) + 1 FROM M_Ledger WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- Cheque numbers used, latest first.
CREATE PROCEDURE GetChequeNo(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT V_id, TRANVNO, EDATE, CashBankCode, ChequeNo, BankName FROM M_Ledger
    WHERE ChequeNo > '''' ', IFNULL(p_SearchParam, ''), ' ORDER BY EDATE DESC, V_id DESC')$$
-- The party's bills up to p_PRDATE (of PURCHASE books for a payment, SALE books for a receipt 'R...') and opening bills,
-- less what vouchers other than p_V_Id (the one being edited) settled; those left to settle.
CREATE PROCEDURE Get_Pending_Bill(p_V_Id INT, p_ACCODE INT, p_CompId INT, p_PR VARCHAR(10), p_PRDATE DATETIME)
  SELECT b.*, BILLAMT - IFNULL((SELECT SUM(d.AMOUNT) FROM D_Ledger d JOIN M_Ledger v ON v.V_id = d.V_id
    WHERE d.V_id <> p_V_Id AND d.BILLVNO = b.BILLVNO AND (b.BILLVNO > 0 OR (d.BILLNO = b.BILLNO AND v.ACCODE = p_ACCODE
    AND v.COMPCODE = p_CompId))), 0) PENDING
  FROM (SELECT VNO BILLVNO, BILLNO, EDATE BILLDATE, NETAMT BILLAMT FROM M_Trans WHERE ACCODE = p_ACCODE
      AND COMPCODE = p_CompId AND EDATE <= p_PRDATE AND Book_Sign(BOOKVNO) = IF(p_PR LIKE 'R%', 1, -1)
    UNION ALL SELECT 0, BILLNO, BILLDATE, AMOUNT FROM Acc_Opening_Bill WHERE Account_id = p_ACCODE AND Comp_Id = p_CompId
      AND BILLDATE <= p_PRDATE) b
  HAVING PENDING > 0 ORDER BY BILLDATE, BILLVNO$$
-- A removed transaction's bill leaves the vouchers that settled it.
CREATE PROCEDURE M_Ledger_From_Transaction_Delete(INOUT p_RetVal BIGINT, p_VNO INT)
BEGIN
  DELETE FROM D_Ledger WHERE BILLVNO = p_VNO;
  SET p_RetVal = ROW_COUNT();
END$$
-- Reopens the closed (locked) books of the year.
CREATE PROCEDURE UNDO_BOOK_CLOSE(INOUT p_RetVal BIGINT, p_YEARID INT)
BEGIN
  UPDATE FinancialYear_Master SET LOCKDATE = NULL WHERE FYear_Id = p_YEARID;
  SET p_RetVal = ROW_COUNT();
END$$
DELIMITER ;
