-- Add/less percentages (ADDP1..7), commission and rate set per book type, party (group), quality (group), colour and size,
-- of M_Add_Less_Comm_Set, each of the session's company (COMPCODE).
CREATE TABLE M_Add_Less_Comm_Set (Entry_Id INT AUTO_INCREMENT PRIMARY KEY, Book_Type INT, PartyGroup_Id INT, Party_Id INT,
  Quality_Group_Id INT, Quality_Id INT, Color_Id INT, Size_Id INT, ADDP1 DECIMAL(18,3), ADDP2 DECIMAL(18,3), ADDP3 DECIMAL(18,3),
  ADDP4 DECIMAL(18,3), ADDP5 DECIMAL(18,3), ADDP6 DECIMAL(18,3), ADDP7 DECIMAL(18,3), Commission DECIMAL(18,3), Rate DECIMAL(18,3),
  Remarks VARCHAR(500), Is_Active TINYINT(1), COMPCODE INT);

DELIMITER $$
CREATE PROCEDURE M_Add_Less_Comm_Set_Insert(INOUT p_RetVal BIGINT, p_Book_Type INT, p_PartyGroup_Id INT, p_Party_Id INT,
  p_Quality_Group_Id INT, p_Quality_Id INT, p_Color_Id INT, p_Size_Id INT, p_ADDP1 DECIMAL(18,3), p_ADDP2 DECIMAL(18,3),
  p_ADDP3 DECIMAL(18,3), p_ADDP4 DECIMAL(18,3), p_ADDP5 DECIMAL(18,3), p_ADDP6 DECIMAL(18,3), p_ADDP7 DECIMAL(18,3),
  p_Commission DECIMAL(18,3), p_Rate DECIMAL(18,3), p_Remarks VARCHAR(500), p_Is_Active TINYINT(1), p_COMPCODE INT)
BEGIN
  INSERT INTO M_Add_Less_Comm_Set (Book_Type, PartyGroup_Id, Party_Id, Quality_Group_Id, Quality_Id, Color_Id, Size_Id, ADDP1, ADDP2,
    ADDP3, ADDP4, ADDP5, ADDP6, ADDP7, Commission, Rate, Remarks, Is_Active, COMPCODE)
  VALUES (p_Book_Type, p_PartyGroup_Id, p_Party_Id, p_Quality_Group_Id, p_Quality_Id, p_Color_Id, p_Size_Id, p_ADDP1, p_ADDP2,
    p_ADDP3, p_ADDP4, p_ADDP5, p_ADDP6, p_ADDP7, p_Commission, p_Rate, p_Remarks, p_Is_Active, p_COMPCODE);
  SET p_RetVal = LAST_INSERT_ID();
END$$
CREATE PROCEDURE M_Add_Less_Comm_Set__Update(INOUT p_RetVal BIGINT, p_Entry_Id INT, p_Book_Type INT, p_PartyGroup_Id INT,
  p_Party_Id INT, p_Quality_Group_Id INT, p_Quality_Id INT, p_Color_Id INT, p_Size_Id INT, p_ADDP1 DECIMAL(18,3),
  p_ADDP2 DECIMAL(18,3), p_ADDP3 DECIMAL(18,3), p_ADDP4 DECIMAL(18,3), p_ADDP5 DECIMAL(18,3), p_ADDP6 DECIMAL(18,3),
  p_ADDP7 DECIMAL(18,3), p_Commission DECIMAL(18,3), p_Rate DECIMAL(18,3), p_Remarks VARCHAR(500), p_Is_Active TINYINT(1),
  p_COMPCODE INT)
BEGIN
  UPDATE M_Add_Less_Comm_Set SET Book_Type = p_Book_Type, PartyGroup_Id = p_PartyGroup_Id, Party_Id = p_Party_Id,
    Quality_Group_Id = p_Quality_Group_Id, Quality_Id = p_Quality_Id, Color_Id = p_Color_Id, Size_Id = p_Size_Id, ADDP1 = p_ADDP1,
    ADDP2 = p_ADDP2, ADDP3 = p_ADDP3, ADDP4 = p_ADDP4, ADDP5 = p_ADDP5, ADDP6 = p_ADDP6, ADDP7 = p_ADDP7,
    Commission = p_Commission, Rate = p_Rate, Remarks = p_Remarks, Is_Active = p_Is_Active, COMPCODE = p_COMPCODE
  WHERE Entry_Id = p_Entry_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Add_Less_Comm_Set WHERE Entry_Id = p_Entry_Id), p_Entry_Id, 0);
END$$
CREATE PROCEDURE M_Add_Less_Comm_Set__Delete(INOUT p_RetVal BIGINT, p_Entry_Id INT)
BEGIN
  DELETE FROM M_Add_Less_Comm_Set WHERE Entry_Id = p_Entry_Id;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Add_Less_Comm_Set__GetData(p_SearchParam TEXT, p_CompId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM M_Add_Less_Comm_Set WHERE COMPCODE = ? ', IFNULL(p_SearchParam, '')) USING p_CompId$$
DELIMITER ;
