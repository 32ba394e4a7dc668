-- Users of M_User; the layout queries join M_Users for the user's full name.
CREATE TABLE M_Users (
  UserID INT AUTO_INCREMENT PRIMARY KEY, User_Name VARCHAR(100), Full_Name VARCHAR(200), Password VARCHAR(100),
  IsActive TINYINT(1) DEFAULT 1, Comp_Id INT, Level_Id INT);

DELIMITER $$
CREATE PROCEDURE M_User_Insert(INOUT p_RetVal BIGINT, p_User_Id INT, p_User_Name VARCHAR(100), p_IsActive TINYINT(1),
  p_Password VARCHAR(100), p_Comp_Id INT, p_Level_Id INT)
BEGIN
  INSERT INTO M_Users (User_Name, Full_Name, Password, IsActive, Comp_Id, Level_Id)
  VALUES (p_User_Name, p_User_Name, p_Password, p_IsActive, p_Comp_Id, p_Level_Id);
  SET p_RetVal = LAST_INSERT_ID();
END$$

CREATE PROCEDURE M_User_Update(INOUT p_RetVal BIGINT, p_User_Id INT, p_User_Name VARCHAR(100), p_IsActive TINYINT(1),
  p_Password VARCHAR(100), p_Comp_Id INT, p_Level_Id INT)
BEGIN
  UPDATE M_Users SET User_Name = p_User_Name, Full_Name = p_User_Name, Password = p_Password, IsActive = p_IsActive,
    Comp_Id = p_Comp_Id, Level_Id = p_Level_Id WHERE UserID = p_User_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Users WHERE UserID = p_User_Id), p_User_Id, 0);
END$$

CREATE PROCEDURE M_Users_Delete(INOUT p_RetVal BIGINT, p_UserID INT)
BEGIN
  DELETE FROM M_Users WHERE UserID = p_UserID;
  SET p_RetVal = ROW_COUNT();
END$$

-- Passwords compare case-sensitively (BINARY); names as the collation does.
CREATE PROCEDURE M_Users_Login(p_Login_Name VARCHAR(100), p_Password VARCHAR(100), p_Branch_Id INT)
  SELECT * FROM M_Users WHERE User_Name = p_Login_Name AND BINARY Password = p_Password AND IsActive = 1$$

-- @RetVal: 1 when the old password was right and the new one is saved, else 0.
CREATE PROCEDURE M_Users_ChangePass(INOUT p_RetVal BIGINT, p_UserID INT, p_Password VARCHAR(100), p_NewPassword VARCHAR(100))
BEGIN
  SET p_RetVal = EXISTS (SELECT 1 FROM M_Users WHERE UserID = p_UserID AND BINARY Password = p_Password);
  UPDATE M_Users SET Password = p_NewPassword WHERE p_RetVal = 1 AND UserID = p_UserID;
END$$

CREATE PROCEDURE M_User_GetData(p_SearchParam TEXT)
BEGIN
  SET @q = CONCAT('SELECT * FROM M_Users WHERE 1=1 ', IFNULL(p_SearchParam, ''));
  PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
END$$

-- The default year: the active one holding today, else the latest active one; 0 when there is none.
CREATE PROCEDURE DEFAULT_FINANCIAL_YEAR(INOUT p_RetVal BIGINT)
  SET p_RetVal = IFNULL((SELECT FYear_Id FROM FinancialYear_Master WHERE Active = 1
    ORDER BY CURDATE() BETWEEN FromDate AND ToDate DESC, ToDate DESC, FYear_Id DESC LIMIT 1), 0)$$

-- Copies every table of this database into a new database <this>_bk<yyyyMMddHHmmss>; @RetVal 1 when done.
-- Names of databases and tables cannot be bound, so they are quoted into the statements.
CREATE PROCEDURE DBBackUpAuto(INOUT p_RetVal BIGINT)
BEGIN
  DECLARE t VARCHAR(64); DECLARE b VARCHAR(128) DEFAULT CONCAT(DATABASE(), '_bk', DATE_FORMAT(NOW(), '%Y%m%d%H%i%s'));
  DECLARE done INT DEFAULT 0;
  DECLARE c CURSOR FOR SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_TYPE = 'BASE TABLE';
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = 1;
  SET @q = CONCAT('CREATE DATABASE `', b, '`'); PREPARE s FROM @q; EXECUTE s;
  OPEN c;
  l: LOOP
    FETCH c INTO t;
    IF done THEN LEAVE l; END IF;
    SET @q = CONCAT('CREATE TABLE `', b, '`.`', t, '` LIKE `', t, '`'); PREPARE s FROM @q; EXECUTE s;
    SET @q = CONCAT('INSERT INTO `', b, '`.`', t, '` SELECT * FROM `', t, '`'); PREPARE s FROM @q; EXECUTE s;
  END LOOP;
  CLOSE c; DEALLOCATE PREPARE s;
  SET p_RetVal = 1;
END$$
DELIMITER ;
