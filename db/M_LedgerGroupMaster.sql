-- The ledger groups of M_LedgerGroupMaster, each of the company the caller names in Company_Id.
CREATE TABLE M_LedgerGroupMaster (LedgerGroup_Id INT AUTO_INCREMENT PRIMARY KEY, LedgerGroup_Name VARCHAR(200), Company_Id INT, Remark VARCHAR(500), Active TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_LedgerGroupMaster_Insert(INOUT p_RetVal BIGINT, p_LedgerGroup_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500), p_Active TINYINT(1))
BEGIN
  INSERT INTO M_LedgerGroupMaster (LedgerGroup_Name, Company_Id, Remark, Active) VALUES (p_LedgerGroup_Name, p_Company_Id, p_Remark, p_Active);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_LedgerGroupMaster_Update(INOUT p_RetVal BIGINT, p_LedgerGroup_Id INT, p_LedgerGroup_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500),
  p_Active TINYINT(1))
BEGIN
  UPDATE M_LedgerGroupMaster SET LedgerGroup_Name = p_LedgerGroup_Name, Company_Id = p_Company_Id, Remark = p_Remark, Active = p_Active WHERE LedgerGroup_Id = p_LedgerGroup_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_LedgerGroupMaster WHERE LedgerGroup_Id = p_LedgerGroup_Id), p_LedgerGroup_Id, 0);
END$$
CREATE PROCEDURE M_LedgerGroupMaster_Delete(INOUT p_RetVal BIGINT, p_LedgerGroup_Id INT)
BEGIN
  DELETE FROM M_LedgerGroupMaster WHERE LedgerGroup_Id = p_LedgerGroup_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_LedgerGroupMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_LedgerGroupMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
