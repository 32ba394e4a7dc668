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
DELIMITER ;
