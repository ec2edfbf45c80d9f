-- Administrator pages (ICDAS_3_0/Administrator): application setup. MariaDB dialect, loads twice.
USE ICDAS_3_0;

DELIMITER $$

-- The one application-setup row: the times arrive as 'yyyy/MM/d H:m' text from the page.
DROP PROCEDURE IF EXISTS App_ApplicationSetup_Manage$$
CREATE PROCEDURE App_ApplicationSetup_Manage(hdnRecordKeyId BIGINT, CompanyId BIGINT, PasswordFrequency SMALLINT,
  BackupLocalPath VARCHAR(500), BackupRemotePath VARCHAR(500), HistoryRestoreDBPath VARCHAR(500), BackupTime VARCHAR(100),
  ReportDisplayDateTime VARCHAR(5), AutoLogOutTime SMALLINT, LoginAttempt TINYINT, EmailSystem TINYINT,
  SMTPAuthentication TINYINT, SMTPEmail VARCHAR(250), SMTPAddress VARCHAR(250), SMTPUserName VARCHAR(100),
  SMTPPassword VARCHAR(100), SMTPEmailPort INT, SMTPEmailSSL SMALLINT, EmailSignature VARCHAR(500), SMSOption TINYINT,
  CommunicationPort VARCHAR(10), Parity VARCHAR(5), BaudRate BIGINT, DataBits TINYINT, StopBits TINYINT,
  TestEmailTime VARCHAR(100), TestEmailAddress VARCHAR(100), TestSMSTime VARCHAR(100), TestSMSMobileNo VARCHAR(100),
  SMSSystem TINYINT, MovingMKTTime VARCHAR(100), LoginName VARCHAR(100), LoginType TINYINT,
  DomainInformation VARCHAR(100), SynchRTCTime VARCHAR(100), BioSynchRTCTime VARCHAR(100),
  OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  UPDATE App_ApplicationSetup s SET
    s.CompanyId = IFNULL(CompanyId, s.CompanyId), s.PasswordFrequency = IFNULL(PasswordFrequency, s.PasswordFrequency),
    s.BackupLocalPath = IFNULL(BackupLocalPath, ''), s.BackupRemotePath = IFNULL(BackupRemotePath, ''),
    s.HistoryRestoreDBPath = IFNULL(HistoryRestoreDBPath, ''),
    s.BackupTime = IFNULL(STR_TO_DATE(BackupTime, '%Y/%m/%d %H:%i'), s.BackupTime),
    s.ReportDisplayDateTime = IFNULL(ReportDisplayDateTime, s.ReportDisplayDateTime),
    s.AutoLogOutTime = IFNULL(AutoLogOutTime, s.AutoLogOutTime), s.LoginAttempt = IFNULL(LoginAttempt, s.LoginAttempt),
    s.EmailSystem = IFNULL(EmailSystem, s.EmailSystem), s.SMTPAuthentication = IFNULL(SMTPAuthentication, s.SMTPAuthentication),
    s.SMTPEmail = IFNULL(SMTPEmail, ''), s.SMTPAddress = IFNULL(SMTPAddress, ''), s.SMTPUserName = IFNULL(SMTPUserName, ''),
    s.SMTPPassword = IFNULL(SMTPPassword, ''), s.SMTPEmailPort = IFNULL(SMTPEmailPort, s.SMTPEmailPort),
    s.SMTPEmailSSL = IFNULL(SMTPEmailSSL, s.SMTPEmailSSL), s.EmailSignature = IFNULL(EmailSignature, ''),
    s.SMSOption = IFNULL(SMSOption, s.SMSOption), s.CommunicationPort = IFNULL(CommunicationPort, s.CommunicationPort),
    s.Parity = IFNULL(Parity, s.Parity), s.BaudRate = IFNULL(BaudRate, s.BaudRate), s.DataBits = IFNULL(DataBits, s.DataBits),
    s.StopBits = IFNULL(StopBits, s.StopBits),
    s.TestEmailTime = IFNULL(STR_TO_DATE(TestEmailTime, '%Y/%m/%d %H:%i'), s.TestEmailTime),
    s.TestEmailAddress = IFNULL(TestEmailAddress, ''),
    s.TestSMSTime = IFNULL(STR_TO_DATE(TestSMSTime, '%Y/%m/%d %H:%i'), s.TestSMSTime),
    s.TestSMSMobileNo = IFNULL(TestSMSMobileNo, ''), s.SMSSystem = IFNULL(SMSSystem, s.SMSSystem),
    s.MovingMKTTime = IFNULL(MovingMKTTime, ''), s.LoginType = IFNULL(LoginType, s.LoginType),
    s.DomainInformation = IFNULL(DomainInformation, ''),
    s.SynchRTCTime = IFNULL(STR_TO_DATE(SynchRTCTime, '%Y/%m/%d %H:%i'), s.SynchRTCTime),
    s.BioSynchRTCTime = IFNULL(STR_TO_DATE(BioSynchRTCTime, '%Y/%m/%d %H:%i'), s.BioSynchRTCTime)
  WHERE IFNULL(hdnRecordKeyId, 0) = 0 OR s.ApplicationSetupId = hdnRecordKeyId;
  SET ReturnId = IFNULL(NULLIF(hdnRecordKeyId, 0), (SELECT MIN(a.ApplicationSetupId) FROM App_ApplicationSetup a)),
      ReturnMessage = 'RECORDS ADDED / UPDATED SUCCESSFULLY';
END$$

DELIMITER ;
