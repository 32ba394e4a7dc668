-- History of bulk mails sent (SendBulkMailHistory).
CREATE TABLE SendBulkMailHistory (
  Mail_Id INT AUTO_INCREMENT PRIMARY KEY, FromEmailId VARCHAR(200), ToEmailId TEXT, CcEmailId TEXT, BccEmailId TEXT,
  MailSubject VARCHAR(500), MailBody LONGTEXT, MailStatus VARCHAR(100), MailSize INT, IsAttachment TINYINT(1),
  NoOfAttachment INT, Remark TEXT, SentIP VARCHAR(100), MACIP VARCHAR(100), PcName VARCHAR(200), BranchId INT,
  EntryBy INT, ManagerId INT, DeptId INT, UserId INT, Entry_Date DATETIME DEFAULT NOW());

DELIMITER $$
CREATE PROCEDURE SendBulkMailHistory_Insert(INOUT p_RetVal BIGINT, p_FromEmailId VARCHAR(200), p_ToEmailId TEXT,
  p_CcEmailId TEXT, p_BccEmailId TEXT, p_MailSubject VARCHAR(500), p_MailBody LONGTEXT, p_MailStatus VARCHAR(100),
  p_MailSize INT, p_IsAttachment TINYINT(1), p_NoOfAttachment INT, p_Remark TEXT, p_SentIP VARCHAR(100),
  p_MACIP VARCHAR(100), p_PcName VARCHAR(200), p_BranchId INT, p_EntryBy INT, p_ManagerId INT, p_DeptId INT, p_UserId INT)
BEGIN
  INSERT INTO SendBulkMailHistory (FromEmailId, ToEmailId, CcEmailId, BccEmailId, MailSubject, MailBody, MailStatus,
    MailSize, IsAttachment, NoOfAttachment, Remark, SentIP, MACIP, PcName, BranchId, EntryBy, ManagerId, DeptId, UserId)
  VALUES (p_FromEmailId, p_ToEmailId, p_CcEmailId, p_BccEmailId, p_MailSubject, p_MailBody, p_MailStatus, p_MailSize,
    p_IsAttachment, p_NoOfAttachment, p_Remark, p_SentIP, p_MACIP, p_PcName, p_BranchId, p_EntryBy, p_ManagerId,
    p_DeptId, p_UserId);
  SET p_RetVal = LAST_INSERT_ID();
END$$
DELIMITER ;
