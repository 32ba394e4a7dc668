-- Item groups of M_Item_Group (no company). Insert takes the caller's Item_Group_Id, the number GetMaxNo offered; the
-- type is set on insert only.
CREATE TABLE M_Item_Group (Item_Group_Id INT AUTO_INCREMENT PRIMARY KEY, Item_Group_Name VARCHAR(200), Item_Group_Type INT,
  IsActive TINYINT(1), Remark VARCHAR(500), Barcode TINYINT(1));

DELIMITER $$
-- An Item_Group_Id of 0 takes the next AUTO_INCREMENT id.
CREATE PROCEDURE M_Item_Group_Insert(INOUT p_RetVal BIGINT, p_Item_Group_Id INT, p_Item_Group_Name VARCHAR(200),
  p_Item_Group_Type INT, p_IsActive TINYINT(1), p_Remark VARCHAR(500), p_Barcode TINYINT(1))
BEGIN
  INSERT INTO M_Item_Group (Item_Group_Id, Item_Group_Name, Item_Group_Type, IsActive, Remark, Barcode)
  VALUES (NULLIF(p_Item_Group_Id, 0), p_Item_Group_Name, p_Item_Group_Type, p_IsActive, p_Remark, p_Barcode);
  SET p_RetVal = IF(p_Item_Group_Id > 0, p_Item_Group_Id, LAST_INSERT_ID());
END$$
CREATE PROCEDURE M_Item_Group_Update(INOUT p_RetVal BIGINT, p_Item_Group_Id INT, p_Item_Group_Name VARCHAR(200),
  p_IsActive TINYINT(1), p_Barcode TINYINT(1), p_Remark VARCHAR(500))
BEGIN
  UPDATE M_Item_Group SET Item_Group_Name = p_Item_Group_Name, IsActive = p_IsActive, Barcode = p_Barcode, Remark = p_Remark
  WHERE Item_Group_Id = p_Item_Group_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Item_Group WHERE Item_Group_Id = p_Item_Group_Id), p_Item_Group_Id, 0);
END$$
CREATE PROCEDURE M_Item_Group_Delete(INOUT p_RetVal BIGINT, p_Item_Group_Id INT)
BEGIN
  DELETE FROM M_Item_Group WHERE Item_Group_Id = p_Item_Group_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Item_Group_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Item_Group WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The next Item_Group_Id.
CREATE PROCEDURE M_Item_Group_GetMaxOrder()
  SELECT IFNULL(MAX(Item_Group_Id), 0) + 1 AS MaxNo FROM M_Item_Group$$
DELIMITER ;
