-- Locations (godowns, branches) of M_LocationMaster, each of the company the caller names in Company_Id.
CREATE TABLE M_LocationMaster (Location_Id INT AUTO_INCREMENT PRIMARY KEY, Location_Name VARCHAR(200), LGST_TIN_NO VARCHAR(20),
  LAddress1 VARCHAR(500), LPin_No VARCHAR(20), LCity_Id INT, LState_Id INT, LCountry_Id INT, Company_Id INT, Remark VARCHAR(500),
  IsActive TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_LocationMaster_Insert(INOUT p_RetVal BIGINT, p_Location_Name VARCHAR(200), p_LGST_TIN_NO VARCHAR(20),
  p_LAddress1 VARCHAR(500), p_LPin_No VARCHAR(20), p_LCity_Id INT, p_LState_Id INT, p_LCountry_Id INT, p_Company_Id INT,
  p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  INSERT INTO M_LocationMaster (Location_Name, LGST_TIN_NO, LAddress1, LPin_No, LCity_Id, LState_Id, LCountry_Id, Company_Id, Remark, IsActive)
  VALUES (p_Location_Name, p_LGST_TIN_NO, p_LAddress1, p_LPin_No, p_LCity_Id, p_LState_Id, p_LCountry_Id, p_Company_Id, p_Remark, p_IsActive);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_LocationMaster_Update(INOUT p_RetVal BIGINT, p_Location_Id INT, p_Location_Name VARCHAR(200),
  p_LGST_TIN_NO VARCHAR(20), p_LAddress1 VARCHAR(500), p_LPin_No VARCHAR(20), p_LCity_Id INT, p_LState_Id INT, p_LCountry_Id INT,
  p_Company_Id INT, p_Remark VARCHAR(500), p_IsActive TINYINT(1))
BEGIN
  UPDATE M_LocationMaster SET Location_Name = p_Location_Name, LGST_TIN_NO = p_LGST_TIN_NO, LAddress1 = p_LAddress1,
    LPin_No = p_LPin_No, LCity_Id = p_LCity_Id, LState_Id = p_LState_Id, LCountry_Id = p_LCountry_Id, Company_Id = p_Company_Id,
    Remark = p_Remark, IsActive = p_IsActive WHERE Location_Id = p_Location_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_LocationMaster WHERE Location_Id = p_Location_Id), p_Location_Id, 0);
END$$
CREATE PROCEDURE M_LocationMaster_Delete(INOUT p_RetVal BIGINT, p_Location_Id INT)
BEGIN
  DELETE FROM M_LocationMaster WHERE Location_Id = p_Location_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_LocationMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_LocationMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The company's locations that SearchParam picks, each with its stock (POPup_Stock) of the quality, colour and size.
CREATE PROCEDURE POPup_Location(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_ColorId INT, p_SizeId INT,
  p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT Location_Id, Location_Name, POPup_Stock(?, ?, Location_Id, ?, ?, 0, ?) Stock
    FROM M_LocationMaster WHERE Company_Id = ? ', IFNULL(p_SearchParam, ''))
    USING p_CompId, p_QualityId, p_ColorId, p_SizeId, p_D_VNO, p_CompId$$
DELIMITER ;
