-- Grid layouts of Util_LayoutDAL: one per user, form, grid type and name.
CREATE TABLE util_Layout (
  Id INT AUTO_INCREMENT PRIMARY KEY, UserNo INT, FormName VARCHAR(200), LayoutType VARCHAR(100),
  LayoutName VARCHAR(200), Layout LONGBLOB, DefaultLayout TINYINT(1), isShared TINYINT(1),
  ShowWatermark TINYINT(1), isLandScape INT);

DELIMITER $$
-- Saves the layout again in place where the user already has one of that form, type and name.
CREATE PROCEDURE util_Layout_SaveLayout(p_USERNO INT, p_FORMNAME VARCHAR(200), p_LayoutType VARCHAR(100),
  p_Layout LONGBLOB, p_DefaultLayout TINYINT(1), p_isShared TINYINT(1), p_ShowWatermark TINYINT(1),
  p_isLandScape INT, p_LayoutName VARCHAR(200))
BEGIN
  IF EXISTS (SELECT 1 FROM util_Layout WHERE UserNo = p_USERNO AND FormName = p_FORMNAME AND LayoutType = p_LayoutType
      AND LayoutName = p_LayoutName) THEN
    UPDATE util_Layout SET Layout = p_Layout, DefaultLayout = p_DefaultLayout, isShared = p_isShared,
      ShowWatermark = p_ShowWatermark, isLandScape = p_isLandScape
    WHERE UserNo = p_USERNO AND FormName = p_FORMNAME AND LayoutType = p_LayoutType AND LayoutName = p_LayoutName;
  ELSE
    INSERT INTO util_Layout (UserNo, FormName, LayoutType, LayoutName, Layout, DefaultLayout, isShared, ShowWatermark, isLandScape)
    VALUES (p_USERNO, p_FORMNAME, p_LayoutType, p_LayoutName, p_Layout, p_DefaultLayout, p_isShared, p_ShowWatermark, p_isLandScape);
  END IF;
END$$
DELIMITER ;
