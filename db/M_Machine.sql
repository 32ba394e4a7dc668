-- Machines of M_Machine, each with its khata (no company).
CREATE TABLE M_Machine (Machine_Id INT AUTO_INCREMENT PRIMARY KEY, Machine_Name VARCHAR(200), Remark VARCHAR(500), Khata_Id INT,
  IsActive TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_Machine_Insert(INOUT p_RetVal BIGINT, p_Machine_Name VARCHAR(200), p_Remark VARCHAR(500), p_Khata_Id INT,
  p_IsActive TINYINT(1))
BEGIN
  INSERT INTO M_Machine (Machine_Name, Remark, Khata_Id, IsActive) VALUES (p_Machine_Name, p_Remark, p_Khata_Id, p_IsActive);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_Machine_Update(INOUT p_RetVal BIGINT, p_Machine_Id INT, p_Machine_Name VARCHAR(200), p_Remark VARCHAR(500),
  p_Khata_Id INT, p_IsActive TINYINT(1))
BEGIN
  UPDATE M_Machine SET Machine_Name = p_Machine_Name, Remark = p_Remark, Khata_Id = p_Khata_Id, IsActive = p_IsActive
  WHERE Machine_Id = p_Machine_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Machine WHERE Machine_Id = p_Machine_Id), p_Machine_Id, 0);
END$$
CREATE PROCEDURE M_Machine_Delete(INOUT p_RetVal BIGINT, p_Machine_Id INT)
BEGIN
  DELETE FROM M_Machine WHERE Machine_Id = p_Machine_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Machine_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Machine WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
