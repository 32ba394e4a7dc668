-- The brands of M_BrandMaster, each of the company the caller names in Company_Id.
CREATE TABLE M_BrandMaster (Brand_Id INT AUTO_INCREMENT PRIMARY KEY, Brand_Name VARCHAR(200), Company_Id INT, Remark VARCHAR(500), Active TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_BrandMaster_Insert(INOUT p_RetVal BIGINT, p_Brand_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500), p_Active TINYINT(1))
BEGIN
  INSERT INTO M_BrandMaster (Brand_Name, Company_Id, Remark, Active) VALUES (p_Brand_Name, p_Company_Id, p_Remark, p_Active);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_BrandMaster_Update(INOUT p_RetVal BIGINT, p_Brand_Id INT, p_Brand_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500),
  p_Active TINYINT(1))
BEGIN
  UPDATE M_BrandMaster SET Brand_Name = p_Brand_Name, Company_Id = p_Company_Id, Remark = p_Remark, Active = p_Active WHERE Brand_Id = p_Brand_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_BrandMaster WHERE Brand_Id = p_Brand_Id), p_Brand_Id, 0);
END$$
CREATE PROCEDURE M_BrandMaster_Delete(INOUT p_RetVal BIGINT, p_Brand_Id INT)
BEGIN
  DELETE FROM M_BrandMaster WHERE Brand_Id = p_Brand_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_BrandMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_BrandMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The company's brands that SearchParam picks; these tables hold no stock, so the other filters go unused.
CREATE PROCEDURE POPup_Brand(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_BrandId INT, p_SizeId INT,
  p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT Brand_Id, Brand_Name FROM M_BrandMaster WHERE Company_Id = ? ', IFNULL(p_SearchParam, '')) USING p_CompId$$
DELIMITER ;
