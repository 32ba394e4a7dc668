-- The colours of M_ColorMaster, each of the company the caller names in Company_Id.
CREATE TABLE M_ColorMaster (Color_Id INT AUTO_INCREMENT PRIMARY KEY, Color_Name VARCHAR(200), Company_Id INT, Remark VARCHAR(500), Active TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_ColorMaster_Insert(INOUT p_RetVal BIGINT, p_Color_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500), p_Active TINYINT(1))
BEGIN
  INSERT INTO M_ColorMaster (Color_Name, Company_Id, Remark, Active) VALUES (p_Color_Name, p_Company_Id, p_Remark, p_Active);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_ColorMaster_Update(INOUT p_RetVal BIGINT, p_Color_Id INT, p_Color_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500),
  p_Active TINYINT(1))
BEGIN
  UPDATE M_ColorMaster SET Color_Name = p_Color_Name, Company_Id = p_Company_Id, Remark = p_Remark, Active = p_Active WHERE Color_Id = p_Color_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_ColorMaster WHERE Color_Id = p_Color_Id), p_Color_Id, 0);
END$$
CREATE PROCEDURE M_ColorMaster_Delete(INOUT p_RetVal BIGINT, p_Color_Id INT)
BEGIN
  DELETE FROM M_ColorMaster WHERE Color_Id = p_Color_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_ColorMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_ColorMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The company's colours that SearchParam picks, each with its stock (POPup_Stock) of the quality, location and size.
CREATE PROCEDURE POPup_Color(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_ColorId INT, p_SizeId INT,
  p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT Color_Id, Color_Name, POPup_Stock(?, ?, ?, Color_Id, ?, 0, ?) Stock FROM M_ColorMaster
    WHERE Company_Id = ? ', IFNULL(p_SearchParam, '')) USING p_CompId, p_QualityId, p_LocationId, p_SizeId, p_D_VNO, p_CompId$$
DELIMITER ;
