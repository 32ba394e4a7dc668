-- Areas of M_Area (no company).
CREATE TABLE M_Area (Area_Id INT AUTO_INCREMENT PRIMARY KEY, Area_Name VARCHAR(200), Remark VARCHAR(500), IsActive TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_Area_Insert(INOUT p_RetVal BIGINT, p_Area_Name VARCHAR(200), p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  INSERT INTO M_Area (Area_Name, Remark, IsActive) VALUES (p_Area_Name, p_Remark, p_IsActive);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_Area_Update(INOUT p_RetVal BIGINT, p_Area_Id INT, p_Area_Name VARCHAR(200), p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  UPDATE M_Area SET Area_Name = p_Area_Name, Remark = p_Remark, IsActive = p_IsActive WHERE Area_Id = p_Area_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Area WHERE Area_Id = p_Area_Id), p_Area_Id, 0);
END$$
CREATE PROCEDURE M_Area_Delete(INOUT p_RetVal BIGINT, p_Area_Id INT)
BEGIN
  DELETE FROM M_Area WHERE Area_Id = p_Area_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Area_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Area WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
