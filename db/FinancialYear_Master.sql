-- Financial years of a company (FinancialYear_Master); GET_NEXT_PRV_YEARID of M_Trans is here, as others write db/M_Trans.sql.
CREATE TABLE FinancialYear_Master (
  FYear_Id INT AUTO_INCREMENT PRIMARY KEY, Comp_Id INT, FromDate DATETIME, ToDate DATETIME, LOCKDATE DATETIME,
  Active TINYINT(1), AccountEffect TINYINT(1), TCS TINYINT(1));

DELIMITER $$
CREATE PROCEDURE FinancialYear_Insert(INOUT p_RetVal BIGINT, p_FromDate DATETIME, p_LOCKDATE DATETIME, p_Comp_Id INT,
  p_ToDate DATETIME, p_Active TINYINT(1), p_AccountEffect TINYINT(1), p_TCS TINYINT(1))
BEGIN
  INSERT INTO FinancialYear_Master (Comp_Id, FromDate, ToDate, LOCKDATE, Active, AccountEffect, TCS)
  VALUES (p_Comp_Id, p_FromDate, p_ToDate, p_LOCKDATE, p_Active, p_AccountEffect, p_TCS);
  SET p_RetVal = LAST_INSERT_ID();
END$$

CREATE PROCEDURE FinancialYear_Update(INOUT p_RetVal BIGINT, p_FYear_Id INT, p_FromDate DATETIME, p_LOCKDATE DATETIME,
  p_Comp_Id INT, p_ToDate DATETIME, p_Active TINYINT(1), p_AccountEffect TINYINT(1), p_TCS TINYINT(1))
BEGIN
  UPDATE FinancialYear_Master SET Comp_Id = p_Comp_Id, FromDate = p_FromDate, ToDate = p_ToDate, LOCKDATE = p_LOCKDATE,
    Active = p_Active, AccountEffect = p_AccountEffect, TCS = p_TCS WHERE FYear_Id = p_FYear_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM FinancialYear_Master WHERE FYear_Id = p_FYear_Id), p_FYear_Id, 0);
END$$

CREATE PROCEDURE FinancialYear_Delete(INOUT p_RetVal BIGINT, p_FYear_Id INT)
BEGIN
  DELETE FROM FinancialYear_Master WHERE FYear_Id = p_FYear_Id;
  SET p_RetVal = ROW_COUNT();
END$$

CREATE PROCEDURE FinancialYear_GetData(p_SearchParam TEXT)
BEGIN
  SET @q = CONCAT('SELECT * FROM FinancialYear_Master WHERE 1=1 ', IFNULL(p_SearchParam, ''), ' ORDER BY Comp_Id, FromDate');
  PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
END$$

-- @RetVal: how many years overlap another year of the same company (0 when none do).
CREATE PROCEDURE CheckYear(INOUT p_RetVal BIGINT)
  SET p_RetVal = (SELECT COUNT(*) FROM FinancialYear_Master a WHERE EXISTS (SELECT 1 FROM FinancialYear_Master b
    WHERE b.Comp_Id = a.Comp_Id AND b.FYear_Id <> a.FYear_Id AND b.FromDate <= a.ToDate AND a.FromDate <= b.ToDate))$$

-- NP 1: the company's year right after the given one; any other NP: the year right before it; 0 when there is none.
CREATE PROCEDURE GET_NEXT_PRV_YEARID(INOUT p_RetVal BIGINT, p_NP INT, p_CompId INT, p_fromdate DATETIME, p_ToDate DATETIME)
  SET p_RetVal = IFNULL(IF(p_NP = 1,
    (SELECT FYear_Id FROM FinancialYear_Master WHERE Comp_Id = p_CompId AND FromDate > p_ToDate ORDER BY FromDate LIMIT 1),
    (SELECT FYear_Id FROM FinancialYear_Master WHERE Comp_Id = p_CompId AND ToDate < p_fromdate ORDER BY ToDate DESC LIMIT 1)), 0)$$
DELIMITER ;
