-- Cities of M_City, each of a state and country (no company).
CREATE TABLE M_City (City_Id INT AUTO_INCREMENT PRIMARY KEY, Country_Id INT, State_Id INT, City_Name VARCHAR(200),
  Remark VARCHAR(500), IsActive TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_City_Insert(INOUT p_RetVal BIGINT, p_Country_Id INT, p_State_Id INT, p_City_Name VARCHAR(200),
  p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  INSERT INTO M_City (Country_Id, State_Id, City_Name, Remark, IsActive)
  VALUES (p_Country_Id, p_State_Id, p_City_Name, p_Remark, p_IsActive);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_City_Update(INOUT p_RetVal BIGINT, p_City_Id INT, p_Country_Id INT, p_State_Id INT, p_City_Name VARCHAR(200),
  p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  UPDATE M_City SET Country_Id = p_Country_Id, State_Id = p_State_Id, City_Name = p_City_Name, Remark = p_Remark,
    IsActive = p_IsActive WHERE City_Id = p_City_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_City WHERE City_Id = p_City_Id), p_City_Id, 0);
END$$
CREATE PROCEDURE M_City_Delete(INOUT p_RetVal BIGINT, p_City_Id INT)
BEGIN
  DELETE FROM M_City WHERE City_Id = p_City_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_City_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_City WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
