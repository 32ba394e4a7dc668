-- Sizes of M_Size (no company). Insert takes the caller's Size_Id, the number GetMaxNo offered.
CREATE TABLE M_Size (Size_Id INT AUTO_INCREMENT PRIMARY KEY, Size_Name VARCHAR(200), IsActive TINYINT(1), Remark VARCHAR(500),
  Length DECIMAL(18,3), Width DECIMAL(18,3), Quantity DECIMAL(18,3));

DELIMITER $$
-- A Size_Id of 0 takes the next AUTO_INCREMENT id.
CREATE PROCEDURE M_Size_Insert(INOUT p_RetVal BIGINT, p_Size_Id INT, p_Size_Name VARCHAR(200), p_IsActive TINYINT(1),
  p_Remark VARCHAR(500), p_Length DECIMAL(18,3), p_Width DECIMAL(18,3), p_Quantity DECIMAL(18,3))
BEGIN
  INSERT INTO M_Size (Size_Id, Size_Name, IsActive, Remark, Length, Width, Quantity)
  VALUES (NULLIF(p_Size_Id, 0), p_Size_Name, p_IsActive, p_Remark, p_Length, p_Width, p_Quantity);
  SET p_RetVal = IF(p_Size_Id > 0, p_Size_Id, LAST_INSERT_ID());
END$$
CREATE PROCEDURE M_Size_Update(INOUT p_RetVal BIGINT, p_Size_Id INT, p_Size_Name VARCHAR(200), p_IsActive TINYINT(1),
  p_Remark VARCHAR(500), p_Length DECIMAL(18,3), p_Width DECIMAL(18,3), p_Quantity DECIMAL(18,3))
BEGIN
  UPDATE M_Size SET Size_Name = p_Size_Name, IsActive = p_IsActive, Remark = p_Remark, Length = p_Length, Width = p_Width,
    Quantity = p_Quantity WHERE Size_Id = p_Size_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Size WHERE Size_Id = p_Size_Id), p_Size_Id, 0);
END$$
CREATE PROCEDURE M_Size_Delete(INOUT p_RetVal BIGINT, p_Size_Id INT)
BEGIN
  DELETE FROM M_Size WHERE Size_Id = p_Size_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Size_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Size WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The next Size_Id.
CREATE PROCEDURE M_Size_GetMaxOrder()
  SELECT IFNULL(MAX(Size_Id), 0) + 1 AS MaxNo FROM M_Size$$
-- Sizes are of no company: the popup lists those SearchParam picks, each with the company's stock (POPup_Stock) of the
-- quality, location and colour.
CREATE PROCEDURE POPup_Size(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_ColorId INT, p_SizeId INT,
  p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT Size_Id, Size_Name, POPup_Stock(?, ?, ?, ?, Size_Id, 0, ?) Stock FROM M_Size WHERE 1=1 ',
    IFNULL(p_SearchParam, '')) USING p_CompId, p_QualityId, p_LocationId, p_ColorId, p_D_VNO$$
DELIMITER ;
