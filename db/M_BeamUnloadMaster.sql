-- Beams unloaded from machines, of M_BeamUnloadMaster, each of the session's company and year; CBY/MBY as in M_BeamMaster.
CREATE TABLE M_BeamUnloadMaster (B_U_id INT AUTO_INCREMENT PRIMARY KEY, unloaddate DATETIME, B_NO INT, Machine_Id INT,
  LoadKhata_Id INT, LoadDate DATETIME, COMPCODE INT, YEARID INT, CBY INT, MBY INT);

DELIMITER $$
CREATE PROCEDURE M_BeamUnloadMaster_Insert(INOUT p_RetVal BIGINT, p_unloaddate DATETIME, p_B_NO INT, p_Machine_Id INT,
  p_LoadKhata_Id INT, p_LoadDate DATETIME, p_COMPCODE INT, p_YEARID INT, p_CBY INT)
BEGIN
  INSERT INTO M_BeamUnloadMaster (unloaddate, B_NO, Machine_Id, LoadKhata_Id, LoadDate, COMPCODE, YEARID, CBY)
  VALUES (p_unloaddate, p_B_NO, p_Machine_Id, p_LoadKhata_Id, p_LoadDate, p_COMPCODE, p_YEARID, p_CBY);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_BeamUnloadMaster_Update(INOUT p_RetVal BIGINT, p_B_U_id INT, p_unloaddate DATETIME, p_B_NO INT, p_Machine_Id INT,
  p_LoadKhata_Id INT, p_LoadDate DATETIME, p_COMPCODE INT, p_YEARID INT, p_MBY INT)
BEGIN
  UPDATE M_BeamUnloadMaster SET unloaddate = p_unloaddate, B_NO = p_B_NO, Machine_Id = p_Machine_Id, LoadKhata_Id = p_LoadKhata_Id,
    LoadDate = p_LoadDate, COMPCODE = p_COMPCODE, YEARID = p_YEARID, MBY = p_MBY WHERE B_U_id = p_B_U_id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_BeamUnloadMaster WHERE B_U_id = p_B_U_id), p_B_U_id, 0);
END$$
CREATE PROCEDURE M_BeamUnloadMaster_Delete(INOUT p_RetVal BIGINT, p_B_U_id INT)
BEGIN
  DELETE FROM M_BeamUnloadMaster WHERE B_U_id = p_B_U_id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_BeamUnloadMaster_GetData(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_BeamUnloadMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The next beam number among the unloads SearchParam picks.
CREATE PROCEDURE Get_M_BeamUnloadMaster_BeamNo(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT IFNULL(MAX(B_NO), 0) + 1 FROM M_BeamUnloadMaster WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
