-- Units of M_Unit (no company). Insert takes the caller's Unit_Id, the number GetMaxNo offered.
CREATE TABLE M_Unit (Unit_Id INT AUTO_INCREMENT PRIMARY KEY, Unit_Name VARCHAR(200), IsActive TINYINT(1), Remark VARCHAR(500),
  Is_Rate TINYINT(1));

DELIMITER $$
-- A Unit_Id of 0 takes the next AUTO_INCREMENT id.
CREATE PROCEDURE M_Unit_Insert(INOUT p_RetVal BIGINT, p_Unit_Id INT, p_Unit_Name VARCHAR(200), p_IsActive TINYINT(1),
  p_Remark VARCHAR(500), p_Is_Rate TINYINT(1))
BEGIN
  INSERT INTO M_Unit (Unit_Id, Unit_Name, IsActive, Remark, Is_Rate) VALUES (NULLIF(p_Unit_Id, 0), p_Unit_Name, p_IsActive, p_Remark, p_Is_Rate);
  SET p_RetVal = IF(p_Unit_Id > 0, p_Unit_Id, LAST_INSERT_ID());
END$$
CREATE PROCEDURE M_Unit_Update(INOUT p_RetVal BIGINT, p_Unit_Id INT, p_Unit_Name VARCHAR(200), p_IsActive TINYINT(1),
  p_Remark VARCHAR(500), p_Is_Rate TINYINT(1))
BEGIN
  UPDATE M_Unit SET Unit_Name = p_Unit_Name, IsActive = p_IsActive, Remark = p_Remark, Is_Rate = p_Is_Rate WHERE Unit_Id = p_Unit_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Unit WHERE Unit_Id = p_Unit_Id), p_Unit_Id, 0);
END$$
CREATE PROCEDURE M_Unit_Delete(INOUT p_RetVal BIGINT, p_Unit_Id INT)
BEGIN
  DELETE FROM M_Unit WHERE Unit_Id = p_Unit_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Unit_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Unit WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The next Unit_Id.
CREATE PROCEDURE M_Unit_GetMaxOrder()
  SELECT IFNULL(MAX(Unit_Id), 0) + 1 AS MaxNo FROM M_Unit$$
-- Units are of no company and hold no stock: the popup lists those SearchParam picks; the other filters go unused.
CREATE PROCEDURE POPup_UNIT(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_ColorId INT, p_SizeId INT,
  p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT Unit_Id, Unit_Name FROM M_Unit WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
