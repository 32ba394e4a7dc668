-- The program's forms (Form_Master) and each user's rights on them per company (Roll_Permission).
CREATE TABLE Form_Master (FormID INT AUTO_INCREMENT PRIMARY KEY, Form_Name VARCHAR(200));
INSERT INTO Form_Master (Form_Name) VALUES ('Company Master'), ('Financial Year'), ('User Master'), ('User Rights'),
  ('Global Setting'), ('Mail Configuration'), ('Send Bulk Mail'), ('Country Master'), ('State Master'), ('City Master'),
  ('Area Master'), ('Ledger Group Master'), ('Ledger Master'), ('Item Group Master'), ('Item Master'), ('Unit Master'),
  ('Size Master'), ('Color Master'), ('Design Master'), ('Brand Master'), ('Batch Master'), ('Location Master'),
  ('Machine Master'), ('Kit Master'), ('Beam Master'), ('Beam Unload'), ('Add Less Commission'), ('Sale'), ('Purchase'),
  ('Payment Receipt'), ('Reports'), ('Database Backup');
CREATE TABLE Roll_Permission (
  Permission_Id INT AUTO_INCREMENT PRIMARY KEY, UserID INT, FormID INT, Can_View TINYINT(1), Can_Add TINYINT(1),
  Can_Edit TINYINT(1), Can_Delete TINYINT(1), COMPID INT);

DELIMITER $$
CREATE PROCEDURE Roll_Permission_Insert(INOUT p_RetVal BIGINT, p_UserID INT, p_FormID INT, p_Can_View TINYINT(1),
  p_Can_Add TINYINT(1), p_Can_Edit TINYINT(1), p_Can_Delete TINYINT(1), p_COMPID INT)
BEGIN
  INSERT INTO Roll_Permission (UserID, FormID, Can_View, Can_Add, Can_Edit, Can_Delete, COMPID)
  VALUES (p_UserID, p_FormID, p_Can_View, p_Can_Add, p_Can_Edit, p_Can_Delete, p_COMPID);
  SET p_RetVal = LAST_INSERT_ID();
END$$

-- No company is sent, so the user's rights on the form are set in every company; @RetVal: the rows matched.
CREATE PROCEDURE Roll_Permission_Update(INOUT p_RetVal BIGINT, p_UserID INT, p_FormID INT, p_Can_View TINYINT(1),
  p_Can_Add TINYINT(1), p_Can_Edit TINYINT(1), p_Can_Delete TINYINT(1))
BEGIN
  UPDATE Roll_Permission SET Can_View = p_Can_View, Can_Add = p_Can_Add, Can_Edit = p_Can_Edit, Can_Delete = p_Can_Delete
  WHERE UserID = p_UserID AND FormID = p_FormID;
  SET p_RetVal = (SELECT COUNT(*) FROM Roll_Permission WHERE UserID = p_UserID AND FormID = p_FormID);
END$$

CREATE PROCEDURE Roll_Permission_Delete(INOUT p_RetVal BIGINT, p_User_ID INT, p_COMPID INT)
BEGIN
  DELETE FROM Roll_Permission WHERE UserID = p_User_ID AND COMPID = p_COMPID;
  SET p_RetVal = ROW_COUNT();
END$$

CREATE PROCEDURE Roll_Permission_GetData(p_Userid INT)
  SELECT r.*, f.Form_Name FROM Roll_Permission r LEFT JOIN Form_Master f ON f.FormID = r.FormID
  WHERE r.UserID = p_Userid ORDER BY r.COMPID, r.FormID$$

-- Every form, with the user's rights on it in the company (0 where none are given).
CREATE PROCEDURE Form_Master_GetData(p_UserID INT, p_COMPID INT)
  SELECT f.FormID, f.Form_Name, IFNULL(r.Can_View, 0) Can_View, IFNULL(r.Can_Add, 0) Can_Add,
    IFNULL(r.Can_Edit, 0) Can_Edit, IFNULL(r.Can_Delete, 0) Can_Delete
  FROM Form_Master f LEFT JOIN Roll_Permission r ON r.FormID = f.FormID AND r.UserID = p_UserID AND r.COMPID = p_COMPID
  ORDER BY f.FormID$$
DELIMITER ;
