-- Beams of M_BeamMaster, each of the session's company and year; CBY/MBY is the user who added/changed it.
CREATE TABLE M_BeamMaster (B_id INT AUTO_INCREMENT PRIMARY KEY, Type INT, EDATE DATETIME, B_NO INT, ProdKhata_Id INT,
  Quality_Id INT, Design_Id INT, Meter DECIMAL(18,3), Taka INT, Shortage DECIMAL(18,3), Warper_Id INT, Wrate DECIMAL(18,3),
  Pasariwala_Id INT, Prate DECIMAL(18,3), Machine_Id INT, LoadKhata_Id INT, LoadDate DATETIME, COMPCODE INT, YEARID INT,
  CBY INT, MBY INT);

DELIMITER $$
CREATE PROCEDURE M_BeamMaster_Insert(INOUT p_RetVal BIGINT, p_Type INT, p_EDATE DATETIME, p_B_NO INT, p_ProdKhata_Id INT,
  p_Quality_Id INT, p_Design_Id INT, p_Meter DECIMAL(18,3), p_Taka INT, p_Shortage DECIMAL(18,3), p_Warper_Id INT,
  p_Wrate DECIMAL(18,3), p_Pasariwala_Id INT, p_Prate DECIMAL(18,3), p_Machine_Id INT, p_LoadKhata_Id INT, p_LoadDate DATETIME,
  p_COMPCODE INT, p_YEARID INT, p_CBY INT)
BEGIN
  INSERT INTO M_BeamMaster (Type, EDATE, B_NO, ProdKhata_Id, Quality_Id, Design_Id, Meter, Taka, Shortage, Warper_Id, Wrate,
    Pasariwala_Id, Prate, Machine_Id, LoadKhata_Id, LoadDate, COMPCODE, YEARID, CBY)
  VALUES (p_Type, p_EDATE, p_B_NO, p_ProdKhata_Id, p_Quality_Id, p_Design_Id, p_Meter, p_Taka, p_Shortage, p_Warper_Id, p_Wrate,
    p_Pasariwala_Id, p_Prate, p_Machine_Id, p_LoadKhata_Id, p_LoadDate, p_COMPCODE, p_YEARID, p_CBY);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_BeamMaster_Update(INOUT p_RetVal BIGINT, p_B_id INT, p_Type INT, p_EDATE DATETIME, p_B_NO INT,
  p_ProdKhata_Id INT, p_Quality_Id INT, p_Design_Id INT, p_Meter DECIMAL(18,3), p_Taka INT, p_Shortage DECIMAL(18,3),
  p_Warper_Id INT, p_Wrate DECIMAL(18,3), p_Pasariwala_Id INT, p_Prate DECIMAL(18,3), p_Machine_Id INT, p_LoadKhata_Id INT,
  p_LoadDate DATETIME, p_COMPCODE INT, p_YEARID INT, p_MBY INT)
BEGIN
  UPDATE M_BeamMaster SET Type = p_Type, EDATE = p_EDATE, B_NO = p_B_NO, ProdKhata_Id = p_ProdKhata_Id, Quality_Id = p_Quality_Id,
    Design_Id = p_Design_Id, Meter = p_Meter, Taka = p_Taka, Shortage = p_Shortage, Warper_Id = p_Warper_Id, Wrate = p_Wrate,
    Pasariwala_Id = p_Pasariwala_Id, Prate = p_Prate, Machine_Id = p_Machine_Id, LoadKhata_Id = p_LoadKhata_Id,
    LoadDate = p_LoadDate, COMPCODE = p_COMPCODE, YEARID = p_YEARID, MBY = p_MBY
  WHERE B_id = p_B_id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_BeamMaster WHERE B_id = p_B_id), p_B_id, 0);
END$$
CREATE PROCEDURE M_BeamMaster_Delete(INOUT p_RetVal BIGINT, p_BId INT)
BEGIN
  DELETE FROM M_BeamMaster WHERE B_id = p_BId;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_BeamMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_BeamMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The next beam number among the beams SearchParam picks.
CREATE PROCEDURE Get_M_BeamMaster_BeamNo(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT IFNULL(MAX(B_NO), 0) + 1 FROM M_BeamMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
