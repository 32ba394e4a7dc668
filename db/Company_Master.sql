-- Companies (Company_Master), their first-run defaults and the database upkeep;
-- UPDATE_BACKUPDBNAME of M_Trans is here, as others write db/M_Trans.sql.
CREATE TABLE Company_Master (
  Comp_Id INT AUTO_INCREMENT PRIMARY KEY, Comp_Name VARCHAR(200), Group_Name VARCHAR(200), Address1 VARCHAR(300),
  Address2 VARCHAR(300), Country_Id INT, State_Id INT, City_Id INT, Pin_No VARCHAR(20), Mobile_No VARCHAR(50),
  Phone_No VARCHAR(50), Email VARCHAR(200), Website VARCHAR(200), GST_TIN_NO VARCHAR(50), PAN_No VARCHAR(50),
  TAN_No VARCHAR(50), IECCODE VARCHAR(50), SWIFTCODE VARCHAR(50), Active TINYINT(1), AddharNo VARCHAR(50),
  Acc_BankName VARCHAR(200), Acc_Bank_Branch VARCHAR(200), Acc_ACNo VARCHAR(50), Acc_IFSC VARCHAR(50),
  EwayId VARCHAR(100), EwayPass VARCHAR(100), GstrId VARCHAR(100), GstrPass VARCHAR(100), BusinessType VARCHAR(100),
  Comp_Code VARCHAR(50), GSTActive TINYINT(1), GSTDATE DATETIME, Company_Logo LONGBLOB);
-- Backups made of a company's period (UPDATE_BACKUPDBNAME), one row per company and period.
CREATE TABLE Backup_DbName (
  Backup_Id INT AUTO_INCREMENT PRIMARY KEY, Comp_Id INT, FromDate DATETIME, ToDate DATETIME, BackupDbName VARCHAR(200),
  Entry_Date DATETIME DEFAULT NOW(), UNIQUE KEY (Comp_Id, FromDate, ToDate));
-- Imports of database IMPGAIN (IMPORT_DATABASE), and the key of each row each one brought, for UNDO_IMPORT_DATABASE.
CREATE TABLE Import_History (
  Import_Id INT AUTO_INCREMENT PRIMARY KEY, ImpDbName VARCHAR(200), RowsImported INT, Import_Date DATETIME DEFAULT NOW());
CREATE TABLE Import_Rows (ImpDbName VARCHAR(200), TableName VARCHAR(64), KeyColumn VARCHAR(64), KeyValue VARCHAR(200));

DELIMITER $$
CREATE PROCEDURE Company_Master_Insert(INOUT p_RetVal BIGINT, p_Company_Logo LONGBLOB, p_Comp_Name VARCHAR(200),
  p_Group_Name VARCHAR(200), p_Address1 VARCHAR(300), p_Address2 VARCHAR(300), p_Country_Id INT, p_State_Id INT,
  p_City_Id INT, p_Pin_No VARCHAR(20), p_Mobile_No VARCHAR(50), p_Phone_No VARCHAR(50), p_Email VARCHAR(200),
  p_Website VARCHAR(200), p_GST_TIN_NO VARCHAR(50), p_PAN_No VARCHAR(50), p_TAN_No VARCHAR(50), p_IECCODE VARCHAR(50),
  p_SWIFTCODE VARCHAR(50), p_Active TINYINT(1), p_AddharNo VARCHAR(50), p_Acc_BankName VARCHAR(200),
  p_Acc_Bank_Branch VARCHAR(200), p_Acc_ACNo VARCHAR(50), p_Acc_IFSC VARCHAR(50), p_EwayId VARCHAR(100),
  p_EwayPass VARCHAR(100), p_GstrId VARCHAR(100), p_GstrPass VARCHAR(100), p_BusinessType VARCHAR(100),
  p_Comp_Code VARCHAR(50), p_GSTActive TINYINT(1), p_GSTDATE DATETIME)
BEGIN
  INSERT INTO Company_Master (Comp_Name, Group_Name, Address1, Address2, Country_Id, State_Id, City_Id, Pin_No,
    Mobile_No, Phone_No, Email, Website, GST_TIN_NO, PAN_No, TAN_No, IECCODE, SWIFTCODE, Active, AddharNo,
    Acc_BankName, Acc_Bank_Branch, Acc_ACNo, Acc_IFSC, EwayId, EwayPass, GstrId, GstrPass, BusinessType, Comp_Code,
    GSTActive, GSTDATE, Company_Logo)
  VALUES (p_Comp_Name, p_Group_Name, p_Address1, p_Address2, p_Country_Id, p_State_Id, p_City_Id, p_Pin_No,
    p_Mobile_No, p_Phone_No, p_Email, p_Website, p_GST_TIN_NO, p_PAN_No, p_TAN_No, p_IECCODE, p_SWIFTCODE, p_Active,
    p_AddharNo, p_Acc_BankName, p_Acc_Bank_Branch, p_Acc_ACNo, p_Acc_IFSC, p_EwayId, p_EwayPass, p_GstrId, p_GstrPass,
    p_BusinessType, p_Comp_Code, p_GSTActive, p_GSTDATE, p_Company_Logo);
  SET p_RetVal = LAST_INSERT_ID();
END$$

CREATE PROCEDURE Company_Master_Update(INOUT p_RetVal BIGINT, p_Company_Logo LONGBLOB, p_Comp_Id INT,
  p_Comp_Name VARCHAR(200), p_Group_Name VARCHAR(200), p_Address1 VARCHAR(300), p_Address2 VARCHAR(300),
  p_Country_Id INT, p_State_Id INT, p_City_Id INT, p_Pin_No VARCHAR(20), p_Mobile_No VARCHAR(50),
  p_Phone_No VARCHAR(50), p_Email VARCHAR(200), p_Website VARCHAR(200), p_GST_TIN_NO VARCHAR(50), p_PAN_No VARCHAR(50),
  p_TAN_No VARCHAR(50), p_IECCODE VARCHAR(50), p_SWIFTCODE VARCHAR(50), p_Active TINYINT(1), p_AddharNo VARCHAR(50),
  p_Acc_BankName VARCHAR(200), p_Acc_Bank_Branch VARCHAR(200), p_Acc_ACNo VARCHAR(50), p_Acc_IFSC VARCHAR(50),
  p_EwayId VARCHAR(100), p_EwayPass VARCHAR(100), p_GstrId VARCHAR(100), p_GstrPass VARCHAR(100),
  p_BusinessType VARCHAR(100), p_Comp_Code VARCHAR(50), p_GSTActive TINYINT(1), p_GSTDATE DATETIME)
BEGIN
  UPDATE Company_Master SET Comp_Name = p_Comp_Name, Group_Name = p_Group_Name, Address1 = p_Address1,
    Address2 = p_Address2, Country_Id = p_Country_Id, State_Id = p_State_Id, City_Id = p_City_Id, Pin_No = p_Pin_No,
    Mobile_No = p_Mobile_No, Phone_No = p_Phone_No, Email = p_Email, Website = p_Website, GST_TIN_NO = p_GST_TIN_NO,
    PAN_No = p_PAN_No, TAN_No = p_TAN_No, IECCODE = p_IECCODE, SWIFTCODE = p_SWIFTCODE, Active = p_Active,
    AddharNo = p_AddharNo, Acc_BankName = p_Acc_BankName, Acc_Bank_Branch = p_Acc_Bank_Branch, Acc_ACNo = p_Acc_ACNo,
    Acc_IFSC = p_Acc_IFSC, EwayId = p_EwayId, EwayPass = p_EwayPass, GstrId = p_GstrId, GstrPass = p_GstrPass,
    BusinessType = p_BusinessType, Comp_Code = p_Comp_Code, GSTActive = p_GSTActive, GSTDATE = p_GSTDATE,
    Company_Logo = p_Company_Logo
  WHERE Comp_Id = p_Comp_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM Company_Master WHERE Comp_Id = p_Comp_Id), p_Comp_Id, 0);
END$$

CREATE PROCEDURE Company_Master_Delete(INOUT p_RetVal BIGINT, p_Comp_id INT)
BEGIN
  DELETE FROM Company_Master WHERE Comp_Id = p_Comp_id;
  SET p_RetVal = ROW_COUNT();
END$$

-- The companies the user may open: all of them, or only the user's own where M_Users.Comp_Id is set. VERCHK is not used.
CREATE PROCEDURE Company_Master_GetData(p_SearchParam TEXT, p_USERID INT, p_VERCHK INT)
BEGIN
  SET @q = CONCAT('SELECT * FROM Company_Master WHERE NOT EXISTS (SELECT 1 FROM M_Users u WHERE u.UserID = ? ',
    'AND u.Comp_Id <> 0 AND u.Comp_Id <> Company_Master.Comp_Id) ', IFNULL(p_SearchParam, ''), ' ORDER BY Comp_Id');
  SET @u = p_USERID;
  PREPARE s FROM @q; EXECUTE s USING @u; DEALLOCATE PREPARE s;
END$$

-- @RetVal: the number of companies.
CREATE PROCEDURE CheckCompany(INOUT p_RetVal BIGINT)
  SET p_RetVal = (SELECT COUNT(*) FROM Company_Master)$$

-- The default ledger groups, and the ledgers ByDefault_Entry and ByDefaultTDSLEDGER give every company (group, name).
CREATE FUNCTION Default_Groups() RETURNS TEXT DETERMINISTIC
  RETURN '["Capital Account","Loans (Liability)","Current Liabilities","Fixed Assets","Investments","Current Assets",
    "Sundry Debtors","Sundry Creditors","Bank Accounts","Cash-in-Hand","Duties & Taxes","Sales Accounts",
    "Purchase Accounts","Direct Expenses","Indirect Expenses","Direct Incomes","Indirect Incomes"]'$$

-- The default books, one of each type the code reckons with (name, Book_Type, the type of the book its entries are
-- brought in against: a sale against a challan, a challan against an order, as AGBOOKVNO).
CREATE FUNCTION Default_Books() RETURNS TEXT DETERMINISTIC
  RETURN '[["Sale","SALE","SALE CHALLAN"],["Sale Challan","SALE CHALLAN","SALE ORDER"],["Sale Order","SALE ORDER",null],
    ["Purchase","PURCHASE","PURCHASE CHALLAN"],["Purchase Challan","PURCHASE CHALLAN","PURCHASE ORDER"],
    ["Purchase Order","PURCHASE ORDER",null],["Payment","PAYMENT",null],["Receipt","RECEIPT",null]]'$$

-- Adds the ledgers (JSON [[group, name], ...]) that each company lacks, under the company's group of that name.
CREATE PROCEDURE Default_Ledgers(INOUT p_RetVal BIGINT, p_Ledgers TEXT)
BEGIN
  INSERT INTO Acc_Ledger_Master (Account_Name, Group_Id, Comp_Id, YEARID)
  SELECT d.n, g.LedgerGroup_Id, c.Comp_Id,
    IFNULL((SELECT MIN(FYear_Id) FROM FinancialYear_Master y WHERE y.Comp_Id = c.Comp_Id), 0)
  FROM Company_Master c JOIN JSON_TABLE(p_Ledgers, '$[*]' COLUMNS (gn VARCHAR(100) PATH '$[0]', n VARCHAR(100) PATH '$[1]')) d
  JOIN M_LedgerGroupMaster g ON g.Company_Id = c.Comp_Id AND g.LedgerGroup_Name = d.gn
  WHERE NOT EXISTS (SELECT 1 FROM Acc_Ledger_Master a WHERE a.Comp_Id = c.Comp_Id AND a.Account_Name = d.n);
  SET p_RetVal = p_RetVal + ROW_COUNT();
END$$

-- Gives every company the default ledger groups, the Cash ledger and a default book of each type it lacks, a new book
-- brought in against the company's book of its against type; @RetVal: the records added.
CREATE PROCEDURE ByDefault_Entry(INOUT p_RetVal BIGINT)
BEGIN
  INSERT INTO M_LedgerGroupMaster (LedgerGroup_Name, Company_Id, Remark, Active)
  SELECT d.n, c.Comp_Id, 'Default', 1
  FROM Company_Master c JOIN JSON_TABLE(Default_Groups(), '$[*]' COLUMNS (n VARCHAR(100) PATH '$')) d
  WHERE NOT EXISTS (SELECT 1 FROM M_LedgerGroupMaster g WHERE g.Company_Id = c.Comp_Id AND g.LedgerGroup_Name = d.n);
  SET p_RetVal = ROW_COUNT();
  CALL Default_Ledgers(p_RetVal, '[["Cash-in-Hand","Cash"]]');
  INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE)
  SELECT d.n, d.t, c.Comp_Id FROM Company_Master c JOIN JSON_TABLE(Default_Books(), '$[*]' COLUMNS (n VARCHAR(100) PATH '$[0]',
    t VARCHAR(30) PATH '$[1]')) d
  WHERE NOT EXISTS (SELECT 1 FROM Book_Setting b WHERE b.COMPCODE = c.Comp_Id AND b.Book_Type = d.t);
  SET p_RetVal = p_RetVal + ROW_COUNT();
  UPDATE Book_Setting b JOIN JSON_TABLE(Default_Books(), '$[*]' COLUMNS (n VARCHAR(100) PATH '$[0]', t VARCHAR(30) PATH '$[1]',
    ag VARCHAR(30) PATH '$[2]')) d ON d.n = b.Book_Name AND d.t = b.Book_Type
  SET b.AGBOOKVNO = (SELECT MIN(a.BOOKVNO) FROM Book_Setting a WHERE a.COMPCODE = b.COMPCODE AND a.Book_Type = d.ag)
  WHERE b.AGBOOKVNO IS NULL AND d.ag IS NOT NULL;
END$$

-- Gives every company the TDS ledgers it lacks; @RetVal: the ledgers added.
CREATE PROCEDURE ByDefaultTDSLEDGER(INOUT p_RetVal BIGINT)
BEGIN
  SET p_RetVal = 0;
  CALL Default_Ledgers(p_RetVal, '[["Duties & Taxes","TDS Payable"],["Duties & Taxes","TDS Receivable"]]');
END$$

-- @RetVal: the number of companies still lacking a default ledger group or a book of a default type (0 when all have them).
CREATE PROCEDURE CheckDefaultEntry(INOUT p_RetVal BIGINT)
  SET p_RetVal = (SELECT COUNT(*) FROM Company_Master c WHERE EXISTS (SELECT 1
    FROM JSON_TABLE(Default_Groups(), '$[*]' COLUMNS (n VARCHAR(100) PATH '$')) d WHERE NOT EXISTS (SELECT 1
    FROM M_LedgerGroupMaster g WHERE g.Company_Id = c.Comp_Id AND g.LedgerGroup_Name = d.n)) OR EXISTS (SELECT 1
    FROM JSON_TABLE(Default_Books(), '$[*]' COLUMNS (t VARCHAR(30) PATH '$[1]')) d WHERE NOT EXISTS (SELECT 1
    FROM Book_Setting b WHERE b.COMPCODE = c.Comp_Id AND b.Book_Type = d.t)))$$

-- Records the backup database of a company's period, again in place for the same company and period; @RetVal: its id.
CREATE PROCEDURE UPDATE_BACKUPDBNAME(INOUT p_RetVal BIGINT, p_COMPID INT, p_FROMDATE DATETIME, p_TODATE DATETIME,
  p_BACKUPDBNAME VARCHAR(200))
BEGIN
  INSERT INTO Backup_DbName (Comp_Id, FromDate, ToDate, BackupDbName) VALUES (p_COMPID, p_FROMDATE, p_TODATE, p_BACKUPDBNAME)
  ON DUPLICATE KEY UPDATE BackupDbName = p_BACKUPDBNAME, Entry_Date = NOW(), Backup_Id = LAST_INSERT_ID(Backup_Id);
  SET p_RetVal = LAST_INSERT_ID();
END$$

CREATE PROCEDURE GetBACKUPDBNAMElist()
  SELECT * FROM Backup_DbName ORDER BY Backup_Id DESC$$

-- The other databases of the server, any of which can be attached as IMPGAIN and imported.
CREATE PROCEDURE Getimpdblist()
  SELECT SCHEMA_NAME AS DbName FROM information_schema.SCHEMATA
  WHERE SCHEMA_NAME NOT IN ('information_schema', 'mysql', 'performance_schema', 'sys', 'master', DATABASE())
  ORDER BY SCHEMA_NAME$$

-- Copies into this database the rows of IMPGAIN's tables (those that share a one-column key with a table here)
-- whose key is not here yet, noting each key; @RetVal: the rows copied. Table and column names are quoted in. Without
-- IMPGAIN it fails, as SQL Server does on a database that is not there.
-- The BAL reads success from the rows the CALL reports, its last statement's (so too for UNDO_IMPORT_DATABASE).
CREATE PROCEDURE IMPORT_DATABASE(INOUT p_RetVal BIGINT, p_IMPDBNAME VARCHAR(200))
BEGIN
  DECLARE t, k VARCHAR(64); DECLARE cols TEXT; DECLARE done INT DEFAULT 0;
  DECLARE c CURSOR FOR SELECT h.TABLE_NAME, MIN(h.COLUMN_NAME) FROM information_schema.COLUMNS h
    JOIN information_schema.COLUMNS i ON i.TABLE_SCHEMA = 'impgain' AND i.TABLE_NAME = h.TABLE_NAME AND i.COLUMN_NAME = h.COLUMN_NAME
    WHERE h.TABLE_SCHEMA = DATABASE() AND h.COLUMN_KEY = 'PRI' AND h.TABLE_NAME NOT IN ('import_history', 'import_rows')
    GROUP BY h.TABLE_NAME HAVING COUNT(*) = 1;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = 1;
  IF NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = 'impgain') THEN
    SIGNAL SQLSTATE '42000' SET MYSQL_ERRNO = 911, MESSAGE_TEXT = 'Database ''IMPGAIN'' does not exist.';
  END IF;
  SET p_RetVal = 0, @n = p_IMPDBNAME, SESSION group_concat_max_len = 65535;
  OPEN c;
  l: LOOP
    FETCH c INTO t, k;
    IF done THEN LEAVE l; END IF;
    SELECT GROUP_CONCAT('`', h.COLUMN_NAME, '`') INTO cols FROM information_schema.COLUMNS h
      JOIN information_schema.COLUMNS i ON i.TABLE_SCHEMA = 'impgain' AND i.TABLE_NAME = t AND i.COLUMN_NAME = h.COLUMN_NAME
      WHERE h.TABLE_SCHEMA = DATABASE() AND h.TABLE_NAME = t;
    SET @w = CONCAT(' FROM impgain.`', t, '` WHERE `', k, '` NOT IN (SELECT `', k, '` FROM `', t, '`)');
    SET @q = CONCAT('INSERT INTO Import_Rows SELECT ?, ?, ?, `', k, '`', @w), @t = t, @k = k;
    PREPARE s FROM @q; EXECUTE s USING @n, @t, @k;
    SET @q = CONCAT('INSERT INTO `', t, '` (', cols, ') SELECT ', cols, @w);
    PREPARE s FROM @q; EXECUTE s;
    SET p_RetVal = p_RetVal + ROW_COUNT();
  END LOOP;
  CLOSE c;
  INSERT INTO Import_History (ImpDbName, RowsImported) VALUES (p_IMPDBNAME, p_RetVal);
END$$

CREATE PROCEDURE GetUndoimpdblist()
  SELECT * FROM Import_History ORDER BY Import_Id DESC$$

-- Deletes the rows the imports named IMPDBNAME brought and forgets those imports; @RetVal: the rows deleted.
CREATE PROCEDURE UNDO_IMPORT_DATABASE(INOUT p_RetVal BIGINT, p_IMPDBNAME VARCHAR(200))
BEGIN
  DECLARE t, k VARCHAR(64); DECLARE done INT DEFAULT 0;
  DECLARE c CURSOR FOR SELECT DISTINCT TableName, KeyColumn FROM Import_Rows WHERE ImpDbName = p_IMPDBNAME;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = 1;
  SET p_RetVal = 0, @n = p_IMPDBNAME;
  OPEN c;
  l: LOOP
    FETCH c INTO t, k;
    IF done THEN LEAVE l; END IF;
    SET @q = CONCAT('DELETE FROM `', t, '` WHERE `', k, '` IN (SELECT KeyValue FROM Import_Rows WHERE ImpDbName = ? AND TableName = ?)'), @t = t;
    PREPARE s FROM @q; EXECUTE s USING @n, @t;
    SET p_RetVal = p_RetVal + ROW_COUNT();
  END LOOP;
  CLOSE c;
  DELETE FROM Import_Rows WHERE ImpDbName = p_IMPDBNAME;
  DELETE FROM Import_History WHERE ImpDbName = p_IMPDBNAME;
END$$

-- MariaDB's counterpart of shrinking the log files: close and reopen the server's logs.
CREATE PROCEDURE SP_ShrinkLogFiles()
  FLUSH LOGS$$
DELIMITER ;
