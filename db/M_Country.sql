-- Countries of M_Country (no company).
CREATE TABLE M_Country (Country_Id INT AUTO_INCREMENT PRIMARY KEY, Country_Name VARCHAR(200), Remark VARCHAR(500), IsActive TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_Country_Insert(INOUT p_RetVal BIGINT, p_Country_Name VARCHAR(200), p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  INSERT INTO M_Country (Country_Name, Remark, IsActive) VALUES (p_Country_Name, p_Remark, p_IsActive);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_Country_Update(INOUT p_RetVal BIGINT, p_Country_Id INT, p_Country_Name VARCHAR(200), p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  UPDATE M_Country SET Country_Name = p_Country_Name, Remark = p_Remark, IsActive = p_IsActive WHERE Country_Id = p_Country_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Country WHERE Country_Id = p_Country_Id), p_Country_Id, 0);
END$$
CREATE PROCEDURE M_Country_Delete(INOUT p_RetVal BIGINT, p_Country_Id INT)
BEGIN
  DELETE FROM M_Country WHERE Country_Id = p_Country_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Country_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Country WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
