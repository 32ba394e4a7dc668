-- States of M_State, each of a country (no company).
CREATE TABLE M_State (State_Id INT AUTO_INCREMENT PRIMARY KEY, Country_Id INT, State_Name VARCHAR(200), Remark VARCHAR(500),
  State_Code VARCHAR(20), Is_Active TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_State_Insert(INOUT p_RetVal BIGINT, p_Country_Id INT, p_State_Name VARCHAR(200), p_Remark VARCHAR(500),
  p_State_Code VARCHAR(20), p_Is_Active TINYINT(1))
BEGIN
  INSERT INTO M_State (Country_Id, State_Name, Remark, State_Code, Is_Active)
  VALUES (p_Country_Id, p_State_Name, p_Remark, p_State_Code, p_Is_Active);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_State_Update(INOUT p_RetVal BIGINT, p_State_Id INT, p_Country_Id INT, p_State_Name VARCHAR(200),
  p_Remark VARCHAR(500), p_State_Code VARCHAR(20), p_Is_Active TINYINT(1))
BEGIN
  UPDATE M_State SET Country_Id = p_Country_Id, State_Name = p_State_Name, Remark = p_Remark, State_Code = p_State_Code,
    Is_Active = p_Is_Active WHERE State_Id = p_State_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_State WHERE State_Id = p_State_Id), p_State_Id, 0);
END$$
CREATE PROCEDURE M_State_Delete(INOUT p_RetVal BIGINT, p_State_Id INT)
BEGIN
  DELETE FROM M_State WHERE State_Id = p_State_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_State_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_State WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
