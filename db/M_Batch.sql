-- Batches of M_Batch (no company). Insert takes the caller's Batch_Id, the number GetMaxNo offered.
CREATE TABLE M_Batch (Batch_Id INT AUTO_INCREMENT PRIMARY KEY, Batch_Name VARCHAR(200), IsActive TINYINT(1), Remark VARCHAR(500),
  MfgDate DATETIME, ExpDate DATETIME);

DELIMITER $$
-- A Batch_Id of 0 takes the next AUTO_INCREMENT id.
CREATE PROCEDURE M_Batch_Insert(INOUT p_RetVal BIGINT, p_Batch_Id INT, p_Batch_Name VARCHAR(200), p_IsActive TINYINT(1),
  p_Remark VARCHAR(500), p_MfgDate DATETIME, p_ExpDate DATETIME)
BEGIN
  INSERT INTO M_Batch (Batch_Id, Batch_Name, IsActive, Remark, MfgDate, ExpDate)
  VALUES (NULLIF(p_Batch_Id, 0), p_Batch_Name, p_IsActive, p_Remark, p_MfgDate, p_ExpDate);
  SET p_RetVal = IF(p_Batch_Id > 0, p_Batch_Id, LAST_INSERT_ID());
END$$
CREATE PROCEDURE M_Batch_Update(INOUT p_RetVal BIGINT, p_Batch_Id INT, p_Batch_Name VARCHAR(200), p_IsActive TINYINT(1),
  p_Remark VARCHAR(500), p_MfgDate DATETIME, p_ExpDate DATETIME)
BEGIN
  UPDATE M_Batch SET Batch_Name = p_Batch_Name, IsActive = p_IsActive, Remark = p_Remark, MfgDate = p_MfgDate, ExpDate = p_ExpDate
  WHERE Batch_Id = p_Batch_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Batch WHERE Batch_Id = p_Batch_Id), p_Batch_Id, 0);
END$$
CREATE PROCEDURE M_Batch_Delete(INOUT p_RetVal BIGINT, p_Batch_Id INT)
BEGIN
  DELETE FROM M_Batch WHERE Batch_Id = p_Batch_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Batch_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Batch WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The next Batch_Id.
CREATE PROCEDURE M_Batch_GetMaxOrder()
  SELECT IFNULL(MAX(Batch_Id), 0) + 1 AS MaxNo FROM M_Batch$$
DELIMITER ;
