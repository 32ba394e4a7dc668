-- Mail settings (MailConfiguration); Insert sends no company, Update sets it.
CREATE TABLE MailConfiguration (
  ConfigId INT AUTO_INCREMENT PRIMARY KEY, SenderMailId VARCHAR(200), SenderPwd VARCHAR(200), MailSignature TEXT,
  SmtpServer VARCHAR(200), SmtpServerPort INT, SmtpServerEnableSsl TINYINT(1), CompId INT);

DELIMITER $$
CREATE PROCEDURE MailConfiguration_Insert(INOUT p_RetVal BIGINT, p_SenderMailId VARCHAR(200), p_SenderPwd VARCHAR(200),
  p_MailSignature TEXT, p_SmtpServer VARCHAR(200), p_SmtpServerPort INT, p_SmtpServerEnableSsl TINYINT(1))
BEGIN
  INSERT INTO MailConfiguration (SenderMailId, SenderPwd, MailSignature, SmtpServer, SmtpServerPort, SmtpServerEnableSsl)
  VALUES (p_SenderMailId, p_SenderPwd, p_MailSignature, p_SmtpServer, p_SmtpServerPort, p_SmtpServerEnableSsl);
  SET p_RetVal = LAST_INSERT_ID();
END$$

CREATE PROCEDURE MailConfiguration_Update(INOUT p_RetVal BIGINT, p_SenderMailId VARCHAR(200), p_SenderPwd VARCHAR(200),
  p_MailSignature TEXT, p_SmtpServer VARCHAR(200), p_SmtpServerPort INT, p_SmtpServerEnableSsl TINYINT(1),
  p_ConfigId INT, p_CompId INT)
BEGIN
  UPDATE MailConfiguration SET SenderMailId = p_SenderMailId, SenderPwd = p_SenderPwd, MailSignature = p_MailSignature,
    SmtpServer = p_SmtpServer, SmtpServerPort = p_SmtpServerPort, SmtpServerEnableSsl = p_SmtpServerEnableSsl,
    CompId = p_CompId WHERE ConfigId = p_ConfigId;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM MailConfiguration WHERE ConfigId = p_ConfigId), p_ConfigId, 0);
END$$

CREATE PROCEDURE MailConfiguration_Delete(INOUT p_RetVal BIGINT, p_ConfigId INT)
BEGIN
  DELETE FROM MailConfiguration WHERE ConfigId = p_ConfigId;
  SET p_RetVal = ROW_COUNT();
END$$

CREATE PROCEDURE MailConfiguration_GetData(p_SearchParam TEXT)
BEGIN
  SET @q = CONCAT('SELECT * FROM MailConfiguration WHERE 1=1 ', IFNULL(p_SearchParam, ''));
  PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
END$$
DELIMITER ;
