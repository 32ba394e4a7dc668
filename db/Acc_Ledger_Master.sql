-- Account ledgers of Acc_Ledger_Master, per company (Comp_Id); InAllFirm shows one in every company; Debit, Credit
-- the year's totals of UPGRADE_LEDGER.
CREATE TABLE Acc_Ledger_Master (
  Account_id INT AUTO_INCREMENT PRIMARY KEY, Account_Name VARCHAR(200), Group_Id INT, LedgerGroup_Id INT,
  Account_Code VARCHAR(50), Contact_Person VARCHAR(200), Address1 VARCHAR(500), Address2 VARCHAR(500), Broker INT,
  Area_Id INT, Country_Id INT, State_Id INT, City_Id INT, Pin_No VARCHAR(20), Mobile_No VARCHAR(50), Phone_No VARCHAR(50),
  Email VARCHAR(200), Website VARCHAR(200), GST_TIN_NO VARCHAR(50), PAN_No VARCHAR(50), TDS_No VARCHAR(50), TDS TINYINT(1),
  GST TINYINT(1), TDSACCNO INT, Op_Balance DECIMAL(18,2) DEFAULT 0, DrCr VARCHAR(5) DEFAULT 'Dr', OpBalDate DATETIME,
  Comp_Id INT, Active TINYINT(1) DEFAULT 1, AddharNo VARCHAR(50), Distance INT, InState TINYINT(1), TaxInvoiceType INT,
  Acc_BankName VARCHAR(200), Acc_Bank_Branch VARCHAR(200), Acc_ACNo VARCHAR(50), Acc_IFSC VARCHAR(50),
  Acc_SWIFT VARCHAR(50), Book_Type INT, AccLockDate DATETIME, CreditDays INT, CreditLimit DECIMAL(18,2), Account_Type INT,
  GstCheck TINYINT(1), TRNSACCODE INT, ADDLESS TINYINT(1), PNLRATIO DECIMAL(18,3), TCS TINYINT(1), YEARID INT,
  InAllFirm TINYINT(1) DEFAULT 0, Debit DECIMAL(18,2), Credit DECIMAL(18,2));
-- A ledger's opening bills in a company and year. _Dt_Detail columns in order: BILLNO, BILLDATE, AMOUNT.
CREATE TABLE Acc_Opening_Bill (Id INT AUTO_INCREMENT PRIMARY KEY, Account_id INT, Comp_Id INT, YEARID INT,
  BILLNO VARCHAR(50), BILLDATE DATETIME, AMOUNT DECIMAL(18,2));

DELIMITER $$
CREATE PROCEDURE Acc_Opening_Bill_Save(p_Account_id INT, p_Comp_Id INT, p_YEARID INT, p_Dt_Detail LONGTEXT)
BEGIN
  DELETE FROM Acc_Opening_Bill WHERE Account_id = p_Account_id AND Comp_Id = p_Comp_Id AND YEARID = p_YEARID;
  INSERT INTO Acc_Opening_Bill (Account_id, Comp_Id, YEARID, BILLNO, BILLDATE, AMOUNT)
  SELECT p_Account_id, p_Comp_Id, p_YEARID, d.* FROM JSON_TABLE(IFNULL(p_Dt_Detail, '[]'), '$[*]' COLUMNS (
    BILLNO VARCHAR(50) PATH '$[0]', BILLDATE DATETIME PATH '$[1]', AMOUNT DECIMAL(18,2) PATH '$[2]')) d;
END$$
-- Entries (transactions and vouchers) naming the ledger in any account column, in companies other than p_Comp_Id.
CREATE FUNCTION Acc_Entries(p_Account_id INT, p_Comp_Id INT) RETURNS INT READS SQL DATA
  RETURN (SELECT COUNT(*) FROM M_Trans WHERE p_Account_id IN (ACCODE, BROKACCODE1, BROKACCODE2, BROKACCODE3, TRNSACCODE,
    AC1ACCODE, ONACCODE, CDACCODE, APCODE) AND COMPCODE <> p_Comp_Id)
  + (SELECT COUNT(*) FROM M_Ledger WHERE p_Account_id IN (ACCODE, CashBankCode) AND COMPCODE <> p_Comp_Id)$$
CREATE PROCEDURE Acc_Ledger_Master_Insert(INOUT p_RetVal BIGINT, p_Account_Name VARCHAR(200), p_Group_Id INT,
  p_LedgerGroup_Id INT, p_Account_Code VARCHAR(50), p_Contact_Person VARCHAR(200), p_Address1 VARCHAR(500),
  p_Address2 VARCHAR(500), p_Broker INT, p_Area_Id INT, p_Country_Id INT, p_State_Id INT, p_City_Id INT, p_Pin_No VARCHAR(20),
  p_Mobile_No VARCHAR(50), p_Phone_No VARCHAR(50), p_Email VARCHAR(200), p_Website VARCHAR(200), p_GST_TIN_NO VARCHAR(50),
  p_PAN_No VARCHAR(50), p_TDS_No VARCHAR(50), p_TDS TINYINT(1), p_GST TINYINT(1), p_TDSACCNO INT, p_Op_Balance DECIMAL(18,2),
  p_DrCr VARCHAR(5), p_OpBalDate DATETIME, p_Comp_Id INT, p_Active TINYINT(1), p_AddharNo VARCHAR(50), p_Distance INT,
  p_InState TINYINT(1), p_TaxInvoiceType INT, p_Acc_BankName VARCHAR(200), p_Acc_Bank_Branch VARCHAR(200),
  p_Acc_ACNo VARCHAR(50), p_Acc_IFSC VARCHAR(50), p_Acc_SWIFT VARCHAR(50), p_Book_Type INT, p_AccLockDate DATETIME,
  p_CreditDays INT, p_CreditLimit DECIMAL(18,2), p_Account_Type INT, p_GstCheck TINYINT(1), p_TRNSACCODE INT,
  p_ADDLESS TINYINT(1), p_PNLRATIO DECIMAL(18,3), p_TCS TINYINT(1), p_YEARID INT, p_InAllFirm TINYINT(1), p_Dt_Detail LONGTEXT)
BEGIN
  INSERT INTO Acc_Ledger_Master (Account_Name, Group_Id, LedgerGroup_Id, Account_Code, Contact_Person, Address1, Address2,
    Broker, Area_Id, Country_Id, State_Id, City_Id, Pin_No, Mobile_No, Phone_No, Email, Website, GST_TIN_NO, PAN_No, TDS_No,
    TDS, GST, TDSACCNO, Op_Balance, DrCr, OpBalDate, Comp_Id, Active, AddharNo, Distance, InState, TaxInvoiceType,
    Acc_BankName, Acc_Bank_Branch, Acc_ACNo, Acc_IFSC, Acc_SWIFT, Book_Type, AccLockDate, CreditDays, CreditLimit,
    Account_Type, GstCheck, TRNSACCODE, ADDLESS, PNLRATIO, TCS, YEARID, InAllFirm)
  VALUES (p_Account_Name, p_Group_Id, p_LedgerGroup_Id, p_Account_Code, p_Contact_Person, p_Address1, p_Address2, p_Broker,
    p_Area_Id, p_Country_Id, p_State_Id, p_City_Id, p_Pin_No, p_Mobile_No, p_Phone_No, p_Email, p_Website, p_GST_TIN_NO,
    p_PAN_No, p_TDS_No, p_TDS, p_GST, p_TDSACCNO, p_Op_Balance, p_DrCr, p_OpBalDate, p_Comp_Id, p_Active, p_AddharNo,
    p_Distance, p_InState, p_TaxInvoiceType, p_Acc_BankName, p_Acc_Bank_Branch, p_Acc_ACNo, p_Acc_IFSC, p_Acc_SWIFT,
    p_Book_Type, p_AccLockDate, p_CreditDays, p_CreditLimit, p_Account_Type, p_GstCheck, p_TRNSACCODE, p_ADDLESS,
    p_PNLRATIO, p_TCS, p_YEARID, p_InAllFirm);
  SET p_RetVal = LAST_INSERT_ID();
  CALL Acc_Opening_Bill_Save(p_RetVal, p_Comp_Id, p_YEARID, p_Dt_Detail);
END$$
-- UpdtOld is taken and not used.
CREATE PROCEDURE Acc_Ledger_Master_Update(INOUT p_RetVal BIGINT, p_Account_id INT, p_Account_Name VARCHAR(200),
  p_Group_Id INT, p_LedgerGroup_Id INT, p_Account_Code VARCHAR(50), p_Contact_Person VARCHAR(200), p_Address1 VARCHAR(500),
  p_Address2 VARCHAR(500), p_Broker INT, p_Area_Id INT, p_Country_Id INT, p_State_Id INT, p_City_Id INT, p_Pin_No VARCHAR(20),
  p_Mobile_No VARCHAR(50), p_Phone_No VARCHAR(50), p_Email VARCHAR(200), p_Website VARCHAR(200), p_GST_TIN_NO VARCHAR(50),
  p_PAN_No VARCHAR(50), p_TDS_No VARCHAR(50), p_GST TINYINT(1), p_TDS TINYINT(1), p_TDSACCNO INT, p_Op_Balance DECIMAL(18,2),
  p_DrCr VARCHAR(5), p_OpBalDate DATETIME, p_Comp_Id INT, p_Active TINYINT(1), p_InAllFirm TINYINT(1), p_AddharNo VARCHAR(50),
  p_Distance INT, p_InState TINYINT(1), p_TaxInvoiceType INT, p_Acc_BankName VARCHAR(200), p_Acc_Bank_Branch VARCHAR(200),
  p_Acc_ACNo VARCHAR(50), p_Acc_IFSC VARCHAR(50), p_Acc_SWIFT VARCHAR(50), p_Book_Type INT, p_AccLockDate DATETIME,
  p_CreditDays INT, p_CreditLimit DECIMAL(18,2), p_Account_Type INT, p_GstCheck TINYINT(1), p_TRNSACCODE INT,
  p_ADDLESS TINYINT(1), p_PNLRATIO DECIMAL(18,3), p_TCS TINYINT(1), p_UpdtOld TINYINT(1), p_YEARID INT, p_Dt_Detail LONGTEXT)
BEGIN
  UPDATE Acc_Ledger_Master SET Account_Name = p_Account_Name, Group_Id = p_Group_Id, LedgerGroup_Id = p_LedgerGroup_Id,
    Account_Code = p_Account_Code, Contact_Person = p_Contact_Person, Address1 = p_Address1, Address2 = p_Address2,
    Broker = p_Broker, Area_Id = p_Area_Id, Country_Id = p_Country_Id, State_Id = p_State_Id, City_Id = p_City_Id,
    Pin_No = p_Pin_No, Mobile_No = p_Mobile_No, Phone_No = p_Phone_No, Email = p_Email, Website = p_Website,
    GST_TIN_NO = p_GST_TIN_NO, PAN_No = p_PAN_No, TDS_No = p_TDS_No, TDS = p_TDS, GST = p_GST, TDSACCNO = p_TDSACCNO,
    Op_Balance = p_Op_Balance, DrCr = p_DrCr, OpBalDate = p_OpBalDate, Comp_Id = p_Comp_Id, Active = p_Active,
    AddharNo = p_AddharNo, Distance = p_Distance, InState = p_InState, TaxInvoiceType = p_TaxInvoiceType,
    Acc_BankName = p_Acc_BankName, Acc_Bank_Branch = p_Acc_Bank_Branch, Acc_ACNo = p_Acc_ACNo, Acc_IFSC = p_Acc_IFSC,
    Acc_SWIFT = p_Acc_SWIFT, Book_Type = p_Book_Type, AccLockDate = p_AccLockDate, CreditDays = p_CreditDays,
    CreditLimit = p_CreditLimit, Account_Type = p_Account_Type, GstCheck = p_GstCheck, TRNSACCODE = p_TRNSACCODE,
    ADDLESS = p_ADDLESS, PNLRATIO = p_PNLRATIO, TCS = p_TCS, InAllFirm = p_InAllFirm
  WHERE Account_id = p_Account_id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM Acc_Ledger_Master WHERE Account_id = p_Account_id), p_Account_id, 0);
  IF p_RetVal > 0 THEN CALL Acc_Opening_Bill_Save(p_Account_id, p_Comp_Id, p_YEARID, p_Dt_Detail); END IF;
END$$
-- _Dt_Detail columns in order: Account_Name, Group_Id, Address1, GST_TIN_NO, Mobile_No, Op_Balance, DrCr.
CREATE PROCEDURE Acc_Ledger_Master_Multy_Insert(INOUT p_RetVal BIGINT, p_Account_Type INT, p_Comp_Id INT, p_YEARID INT,
  p_Dt_Detail LONGTEXT)
BEGIN
  INSERT INTO Acc_Ledger_Master (Account_Name, Group_Id, Address1, GST_TIN_NO, Mobile_No, Op_Balance, DrCr, Account_Type,
    Comp_Id, YEARID)
  SELECT d.*, p_Account_Type, p_Comp_Id, p_YEARID FROM JSON_TABLE(p_Dt_Detail, '$[*]' COLUMNS (
    Account_Name VARCHAR(200) PATH '$[0]', Group_Id INT PATH '$[1]', Address1 VARCHAR(500) PATH '$[2]',
    GST_TIN_NO VARCHAR(50) PATH '$[3]', Mobile_No VARCHAR(50) PATH '$[4]', Op_Balance DECIMAL(18,2) PATH '$[5]',
    DrCr VARCHAR(5) PATH '$[6]')) d;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE Acc_Opening_QuickUpdate(INOUT p_RetVal BIGINT, p_Account_id INT, p_Op_Balance DECIMAL(18,2), p_DrCr VARCHAR(5),
  p_OpBalDate DATETIME, p_Comp_Id INT, p_YEARID INT, p_Broker INT, p_Dt_Detail LONGTEXT)
BEGIN
  UPDATE Acc_Ledger_Master SET Op_Balance = p_Op_Balance, DrCr = p_DrCr, OpBalDate = p_OpBalDate, Broker = p_Broker
  WHERE Account_id = p_Account_id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM Acc_Ledger_Master WHERE Account_id = p_Account_id), p_Account_id, 0);
  IF p_RetVal > 0 THEN CALL Acc_Opening_Bill_Save(p_Account_id, p_Comp_Id, p_YEARID, p_Dt_Detail); END IF;
END$$
CREATE PROCEDURE ACC_USEIN_OTHER_COMPANY(INOUT p_RetVal BIGINT, p_Account_id INT, p_Comp_Id INT)
  SET p_RetVal = Acc_Entries(p_Account_id, p_Comp_Id)$$
CREATE PROCEDURE Acc_Ledger_Master_Delete(INOUT p_RetVal BIGINT, p_Account_id INT)
BEGIN
  DELETE FROM Acc_Ledger_Master WHERE Account_id = p_Account_id;
  SET p_RetVal = ROW_COUNT();
  DELETE FROM Acc_Opening_Bill WHERE Account_id = p_Account_id;
END$$
-- Moves the company's entries and opening bills of p_Account_id to p_WithAccount_id, adds its opening balance there and
-- removes it.
CREATE PROCEDURE Acc_Ledger_Master_MERGE(INOUT p_RetVal BIGINT, p_Account_id INT, p_WithAccount_id INT, p_COMPCODE INT,
  p_YEARID INT)
BEGIN
  SET @a = p_Account_id, @w = p_WithAccount_id;
  UPDATE M_Trans SET ACCODE = IF(ACCODE = @a, @w, ACCODE), BROKACCODE1 = IF(BROKACCODE1 = @a, @w, BROKACCODE1),
    BROKACCODE2 = IF(BROKACCODE2 = @a, @w, BROKACCODE2), BROKACCODE3 = IF(BROKACCODE3 = @a, @w, BROKACCODE3),
    TRNSACCODE = IF(TRNSACCODE = @a, @w, TRNSACCODE), AC1ACCODE = IF(AC1ACCODE = @a, @w, AC1ACCODE),
    ONACCODE = IF(ONACCODE = @a, @w, ONACCODE), CDACCODE = IF(CDACCODE = @a, @w, CDACCODE), APCODE = IF(APCODE = @a, @w, APCODE)
  WHERE COMPCODE = p_COMPCODE;
  UPDATE M_Ledger SET ACCODE = IF(ACCODE = @a, @w, ACCODE), CashBankCode = IF(CashBankCode = @a, @w, CashBankCode)
  WHERE COMPCODE = p_COMPCODE;
  UPDATE Acc_Opening_Bill SET Account_id = @w WHERE Account_id = @a;
  UPDATE Acc_Ledger_Master w JOIN Acc_Ledger_Master a ON a.Account_id = @a
  SET w.Op_Balance = ABS(IF(w.DrCr = 'Cr', -1, 1) * w.Op_Balance + IF(a.DrCr = 'Cr', -1, 1) * a.Op_Balance),
    w.DrCr = IF(IF(w.DrCr = 'Cr', -1, 1) * w.Op_Balance + IF(a.DrCr = 'Cr', -1, 1) * a.Op_Balance < 0, 'Cr', 'Dr')
  WHERE w.Account_id = @w;
  DELETE FROM Acc_Ledger_Master WHERE Account_id = @a;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE GET_Opening_Balance_Detail(p_AccountId VARCHAR(4000), p_CompId INT, p_YearId INT)
  SELECT * FROM Acc_Opening_Bill WHERE FIND_IN_SET(Account_id, p_AccountId) AND Comp_Id = p_CompId AND YEARID = p_YearId$$
-- Opening (Dr +, Cr -) plus the company's entries of the year: on a voucher ACCODE is debited and CashBankCode
-- credited, the reverse on a receipt (PayRecType 'R...'); a transaction's NETAMT debits the party (ACCODE) in a SALE
-- book and credits it in a PURCHASE book (Book_Sign).
CREATE PROCEDURE GetAccBalance(p_Account_id INT, p_CompId INT, p_YearId INT)
  SELECT Account_id, Opening, Opening + Entries Balance FROM (SELECT Account_id, IF(DrCr = 'Cr', -1, 1) * IFNULL(Op_Balance, 0) Opening,
    (SELECT IFNULL(SUM(Book_Sign(BOOKVNO) * NETAMT), 0) FROM M_Trans WHERE ACCODE = p_Account_id
      AND COMPCODE = p_CompId AND YEARID = p_YearId)
    + (SELECT IFNULL(SUM(IF(PayRecType LIKE 'R%', -1, 1) * ((ACCODE = p_Account_id) - (CashBankCode = p_Account_id)) * AMOUNT), 0) FROM M_Ledger
      WHERE p_Account_id IN (ACCODE, CashBankCode) AND COMPCODE = p_CompId AND YEARID = p_YearId) Entries
  FROM Acc_Ledger_Master WHERE Account_id = p_Account_id) b$$
-- The SearchParam of GetData and GetData_Search is a whole condition on acc (GetDataTable adds the company's; GetData
-- keeps to the company's ledgers and those in all firms, as GetTDSPARTYDataTable adds none).
CREATE PROCEDURE M_Acc_Ledger_Master_GetData(p_SearchParam TEXT, p_CompId INT, p_YearId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT acc.*, g.LedgerGroup_Name FROM Acc_Ledger_Master acc LEFT JOIN M_LedgerGroupMaster g
    ON g.LedgerGroup_Id = acc.Group_Id WHERE (acc.Comp_Id = ? OR acc.InAllFirm = 1) AND ', IFNULL(NULLIF(p_SearchParam, ''), '1=1'))
  USING p_CompId$$
CREATE PROCEDURE M_Acc_Ledger_Master_GetData_Search(p_SearchParam TEXT, p_CompId INT, p_YearId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT acc.Account_id, acc.Account_Name, acc.Account_Code, g.LedgerGroup_Name, acc.Address1,
    acc.City_Id, acc.GST_TIN_NO, acc.Mobile_No FROM Acc_Ledger_Master acc LEFT JOIN M_LedgerGroupMaster g
    ON g.LedgerGroup_Id = acc.Group_Id WHERE ', IFNULL(NULLIF(p_SearchParam, ''), '1=1'))$$
-- The company's ledgers with no entry in any company.
CREATE PROCEDURE M_Acc_Ledger_Master_GetUnUsedData(p_CompId INT)
  SELECT * FROM Acc_Ledger_Master WHERE Comp_Id = p_CompId AND Acc_Entries(Account_id, -1) = 0$$
CREATE PROCEDURE M_Acc_Ledger_Master_GetData_Menu(p_SearchParam TEXT, p_CompId INT, p_YearId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT acc.Account_id, acc.Account_Name, g.LedgerGroup_Name FROM Acc_Ledger_Master acc
    LEFT JOIN M_LedgerGroupMaster g ON g.LedgerGroup_Id = acc.Group_Id WHERE (acc.Comp_Id = ? OR acc.InAllFirm = 1) ',
    IFNULL(p_SearchParam, '')) USING p_CompId$$
-- Ledgers for the other side of a journal voucher: the company's, but p_AccId.
CREATE PROCEDURE M_JV_Ledger_Master_GetData(p_SearchParam TEXT, p_AccId INT, p_CompId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT acc.Account_id, acc.Account_Name, g.LedgerGroup_Name FROM Acc_Ledger_Master acc
    LEFT JOIN M_LedgerGroupMaster g ON g.LedgerGroup_Id = acc.Group_Id WHERE (acc.Comp_Id = ? OR acc.InAllFirm = 1)
    AND acc.Account_id <> ? ', IFNULL(p_SearchParam, '')) USING p_CompId, IFNULL(p_AccId, 0)$$
-- The ledgers, then their opening bills.
CREATE PROCEDURE Acc_Ledger_GetData_Master(p_SearchParam TEXT)
BEGIN
  EXECUTE IMMEDIATE CONCAT('CREATE OR REPLACE TEMPORARY TABLE t_acc SELECT * FROM Acc_Ledger_Master acc WHERE 1=1 ',
    IFNULL(p_SearchParam, ''));
  SELECT * FROM t_acc;
  SELECT b.* FROM Acc_Opening_Bill b JOIN t_acc a ON a.Account_id = b.Account_id;
END$$
DELIMITER ;
