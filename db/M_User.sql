-- Users of M_User; the layout queries join M_Users for the user's full name.
CREATE TABLE M_Users (
  UserID INT AUTO_INCREMENT PRIMARY KEY, User_Name VARCHAR(100), Full_Name VARCHAR(200), Password VARCHAR(100),
  IsActive TINYINT(1) DEFAULT 1, Comp_Id INT, Level_Id INT);
