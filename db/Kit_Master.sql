-- Kits of Kit_Master, each of the session's company, and their item lines in Kit_Detail.
CREATE TABLE Kit_Master (Kit_id INT AUTO_INCREMENT PRIMARY KEY, Kit_Name VARCHAR(200), Comp_Id INT);
-- Filled from @Dt_Detail, columns in order: Item_Id, Qty.
CREATE TABLE Kit_Detail (Kit_Detail_Id INT AUTO_INCREMENT PRIMARY KEY, Kit_id INT, Item_Id INT, Qty DECIMAL(18,3));

DELIMITER $$
CREATE PROCEDURE Kit_Master_Insert(INOUT p_RetVal BIGINT, p_Kit_Name VARCHAR(200), p_Comp_Id INT, p_Dt_Detail LONGTEXT)
BEGIN
  INSERT INTO Kit_Master (Kit_Name, Comp_Id) VALUES (p_Kit_Name, p_Comp_Id);
  SET p_RetVal = LAST_INSERT_ID();
  INSERT INTO Kit_Detail (Kit_id, Item_Id, Qty) SELECT p_RetVal, Item_Id, Qty
  FROM JSON_TABLE(p_Dt_Detail, '$[*]' COLUMNS (Item_Id INT PATH '$[0]', Qty DECIMAL(18,3) PATH '$[1]')) d;
END$$
-- The kit's lines are replaced by those sent.
CREATE PROCEDURE Kit_Master_Update(INOUT p_RetVal BIGINT, p_Kit_id INT, p_Kit_Name VARCHAR(200), p_Comp_Id INT, p_Dt_Detail LONGTEXT)
BEGIN
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM Kit_Master WHERE Kit_id = p_Kit_id), p_Kit_id, 0);
  IF p_RetVal > 0 THEN
    UPDATE Kit_Master SET Kit_Name = p_Kit_Name, Comp_Id = p_Comp_Id WHERE Kit_id = p_Kit_id;
    DELETE FROM Kit_Detail WHERE Kit_id = p_Kit_id;
    INSERT INTO Kit_Detail (Kit_id, Item_Id, Qty) SELECT p_Kit_id, Item_Id, Qty
    FROM JSON_TABLE(p_Dt_Detail, '$[*]' COLUMNS (Item_Id INT PATH '$[0]', Qty DECIMAL(18,3) PATH '$[1]')) d;
  END IF;
END$$
CREATE PROCEDURE Kit_Master_Delate(INOUT p_RetVal BIGINT, p_Kit_id INT)
BEGIN
  DELETE FROM Kit_Master WHERE Kit_id = p_Kit_id;
  SET p_RetVal = ROW_COUNT();
  DELETE FROM Kit_Detail WHERE Kit_id = p_Kit_id;
END$$
CREATE PROCEDURE M_Kit_GetData(p_SearchParam TEXT, p_CompId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT * FROM Kit_Master WHERE Comp_Id = ? ', IFNULL(p_SearchParam, '')) USING p_CompId$$
CREATE PROCEDURE POPup_KIT(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT Kit_id, Kit_Name FROM Kit_Master WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
-- The lines of the company's kits that SearchParam picks, in the order they were sent.
CREATE PROCEDURE GET_Kit_Detail(p_SearchParam TEXT, p_CompId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT Kit_id, Kit_Name, Item_Id, Qty FROM Kit_Master JOIN Kit_Detail USING (Kit_id) WHERE Comp_Id = ? ',
    IFNULL(p_SearchParam, ''), ' ORDER BY Kit_Detail_Id') USING p_CompId$$
DELIMITER ;
