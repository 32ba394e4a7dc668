-- The designs of M_DesignMaster, each of the company the caller names in Company_Id.
CREATE TABLE M_DesignMaster (Design_Id INT AUTO_INCREMENT PRIMARY KEY, Design_Name VARCHAR(200), Company_Id INT, Remark VARCHAR(500), Active TINYINT(1));

DELIMITER $$
CREATE PROCEDURE M_DesignMaster_Insert(INOUT p_RetVal BIGINT, p_Design_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500), p_Active TINYINT(1))
BEGIN
  INSERT INTO M_DesignMaster (Design_Name, Company_Id, Remark, Active) VALUES (p_Design_Name, p_Company_Id, p_Remark, p_Active);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_DesignMaster_Update(INOUT p_RetVal BIGINT, p_Design_Id INT, p_Design_Name VARCHAR(200), p_Company_Id INT, p_Remark VARCHAR(500),
  p_Active TINYINT(1))
BEGIN
  UPDATE M_DesignMaster SET Design_Name = p_Design_Name, Company_Id = p_Company_Id, Remark = p_Remark, Active = p_Active WHERE Design_Id = p_Design_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_DesignMaster WHERE Design_Id = p_Design_Id), p_Design_Id, 0);
END$$
CREATE PROCEDURE M_DesignMaster_Delete(INOUT p_RetVal BIGINT, p_Design_Id INT)
BEGIN
  DELETE FROM M_DesignMaster WHERE Design_Id = p_Design_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_DesignMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_DesignMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The company's designs that SearchParam picks, each with its stock (POPup_Stock) of the quality, location and size.
CREATE PROCEDURE POPup_Design(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_DesignId INT, p_SizeId INT,
  p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT Design_Id, Design_Name, POPup_Stock(?, ?, ?, 0, ?, Design_Id, ?) Stock FROM M_DesignMaster
    WHERE Company_Id = ? ', IFNULL(p_SearchParam, '')) USING p_CompId, p_QualityId, p_LocationId, p_SizeId, p_D_VNO, p_CompId$$
DELIMITER ;
