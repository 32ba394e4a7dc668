-- Common: the server date (Select GetDate()) and the error log (WriteError_Log).
CREATE FUNCTION GetDate() RETURNS DATETIME RETURN NOW();

CREATE TABLE ErrorLog (
  Id INT AUTO_INCREMENT PRIMARY KEY, ErrorLog TEXT, Dept_Id INT, Manager_Id INT, Form_Name VARCHAR(200),
  Event_Type VARCHAR(200), Branch_Id INT, FY_Id INT, User_Id INT, Error_Type VARCHAR(200),
  Conn_String VARCHAR(500), Remark TEXT, Entry_Date DATETIME DEFAULT NOW());

DELIMITER $$
CREATE PROCEDURE ErrorLog_Entry_Insert(p_ErrorLog TEXT, p_Dept_Id INT, p_Manager_Id INT, p_Form_Name VARCHAR(200),
  p_Event_Type VARCHAR(200), p_Branch_Id INT, p_FY_Id INT, p_User_Id INT, p_Error_Type VARCHAR(200),
  p_Conn_String VARCHAR(500), p_Remark TEXT)
BEGIN
  INSERT INTO ErrorLog (ErrorLog, Dept_Id, Manager_Id, Form_Name, Event_Type, Branch_Id, FY_Id, User_Id, Error_Type, Conn_String, Remark)
  VALUES (p_ErrorLog, p_Dept_Id, p_Manager_Id, p_Form_Name, p_Event_Type, p_Branch_Id, p_FY_Id, p_User_Id, p_Error_Type, p_Conn_String, p_Remark);
END$$
DELIMITER ;
