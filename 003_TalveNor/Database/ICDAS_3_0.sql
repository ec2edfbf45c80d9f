-- ICDAS_3_0: tables, procedures and seed rows, in MariaDB's dialect (SQL Server stand-in).
USE ICDAS_3_0;

CREATE TABLE IF NOT EXISTS App_Company (
  BranchId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyLevel TINYINT NOT NULL DEFAULT 1,
  GroupId BIGINT NOT NULL DEFAULT 0,
  CompanyCode VARCHAR(20) NOT NULL DEFAULT '',
  CompanyName VARCHAR(100) NOT NULL DEFAULT '',
  HeaderNote VARCHAR(250) NOT NULL DEFAULT '',
  FooterNote VARCHAR(250) NOT NULL DEFAULT '',
  AchiveMonth TINYINT NOT NULL DEFAULT 0,
  EmailStatus TINYINT NOT NULL DEFAULT 1,
  EmailAlertDelay SMALLINT NOT NULL DEFAULT 0,
  AlertEmailAddress VARCHAR(1000) NOT NULL DEFAULT '',
  EmailTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  SupervisorEmailAdd VARCHAR(1000) NOT NULL DEFAULT '',
  SMSStatus TINYINT NOT NULL DEFAULT 1,
  SMSAlertDelay SMALLINT NOT NULL DEFAULT 0,
  MobileUserName VARCHAR(1000) NOT NULL DEFAULT '',
  MobileNo VARCHAR(1000) NOT NULL DEFAULT '',
  ArchiveEmailReminderDate DATETIME NULL,
  RecordStatus TINYINT NOT NULL DEFAULT 0,
  -- The local service's machine key, the activation key given for it, and the last check's
  -- result (Company_Activation, Company_Activation_Update in ICDAS_3_0_Service.sql).
  SoftKey VARCHAR(200) NOT NULL DEFAULT '',
  ActivationKey VARCHAR(200) NOT NULL DEFAULT '',
  ActivationStatus TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS App_ApplicationSetup (
  ApplicationSetupId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyId BIGINT NOT NULL DEFAULT 1,
  PasswordFrequency SMALLINT NOT NULL DEFAULT 90,
  BackupLocalPath VARCHAR(500) NOT NULL DEFAULT '',
  BackupRemotePath VARCHAR(500) NOT NULL DEFAULT '',
  HistoryRestoreDBPath VARCHAR(500) NOT NULL DEFAULT '',
  BackupTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ReportDisplayDateTime VARCHAR(5) NOT NULL DEFAULT '0',
  AutoLogOutTime SMALLINT NOT NULL DEFAULT 10,
  LoginAttempt TINYINT NOT NULL DEFAULT 3,
  EmailSystem TINYINT NOT NULL DEFAULT 1,
  SMTPAuthentication TINYINT NOT NULL DEFAULT 1,
  SMTPEmail VARCHAR(250) NOT NULL DEFAULT '',
  SMTPAddress VARCHAR(250) NOT NULL DEFAULT '',
  SMTPUserName VARCHAR(100) NOT NULL DEFAULT '',
  SMTPPassword VARCHAR(100) NOT NULL DEFAULT '',
  SMTPEmailPort INT NOT NULL DEFAULT 25,
  SMTPEmailSSL SMALLINT NOT NULL DEFAULT 1,
  EmailSignature VARCHAR(500) NOT NULL DEFAULT '',
  SMSOption TINYINT NOT NULL DEFAULT 1,
  CommunicationPort VARCHAR(10) NOT NULL DEFAULT '1',
  Parity VARCHAR(5) NOT NULL DEFAULT 'N',
  BaudRate BIGINT NOT NULL DEFAULT 9600,
  DataBits TINYINT NOT NULL DEFAULT 8,
  StopBits TINYINT NOT NULL DEFAULT 1,
  SMSDelay INT NOT NULL DEFAULT 5,
  TestEmailTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  TestEmailAddress VARCHAR(100) NOT NULL DEFAULT '',
  TestSMSTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  TestSMSMobileNo VARCHAR(100) NOT NULL DEFAULT '',
  SMSSystem TINYINT NOT NULL DEFAULT 1,
  MovingMKTTime VARCHAR(100) NOT NULL DEFAULT '',
  LoginType TINYINT NOT NULL DEFAULT 0,
  DomainInformation VARCHAR(100) NOT NULL DEFAULT '',
  SynchRTCTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  BioSynchRTCTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ApplicationVersion VARCHAR(20) NOT NULL DEFAULT '3.0'
);

CREATE TABLE IF NOT EXISTS App_Users_Login_Temp (
  LoginTempId BIGINT AUTO_INCREMENT PRIMARY KEY,
  LoginName VARCHAR(100) NOT NULL,
  LoginDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS App_UserAuditTrail (
  UserAuditTrailId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyId BIGINT NOT NULL DEFAULT 0,
  UserName VARCHAR(100) NOT NULL DEFAULT '',
  Name VARCHAR(500) NOT NULL DEFAULT '',
  AuditTrail VARCHAR(500) NOT NULL DEFAULT '',
  TableName VARCHAR(100) NOT NULL DEFAULT '',
  LogDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS EquipmentMaster (
  EquipmentMasterId BIGINT AUTO_INCREMENT PRIMARY KEY,
  BranchId BIGINT NOT NULL DEFAULT 1,
  EquipmentName VARCHAR(50) NOT NULL DEFAULT '',
  EquipmentId VARCHAR(50) NOT NULL DEFAULT '',
  EquipmentType VARCHAR(10) NOT NULL DEFAULT '',
  CompanyCode VARCHAR(20) NOT NULL DEFAULT '',
  DoorAccessType VARCHAR(5) NOT NULL DEFAULT '',
  BiometricIPAddress VARCHAR(50) NOT NULL DEFAULT '',
  EquipmentStatus TINYINT NOT NULL DEFAULT 0,
  -- What the local service reads (EquipmentMaster_List_Service) and stores (the web service's
  -- EquipmentStatusXML: 1 offline; EquipmentMaster_Update_Service).
  EquipmentOnlineStatus TINYINT NOT NULL DEFAULT 0,
  ActiveChannel INT NOT NULL DEFAULT 0,
  EquipmentAccessUserName VARCHAR(1000) NOT NULL DEFAULT '',
  EquipmentAccessUserCode VARCHAR(1000) NOT NULL DEFAULT '',
  TempratureSetValue DECIMAL(10,2) NULL, TempratureLowerLimit DECIMAL(10,2) NULL,
  TempratureUpperLimit DECIMAL(10,2) NULL, TempratureLowerLowerLimit DECIMAL(10,2) NULL,
  TempratureUpperUpperLimit DECIMAL(10,2) NULL,
  HumiditySetValue DECIMAL(10,2) NULL, HumidityLowerLimit DECIMAL(10,2) NULL,
  HumidityUpperLimit DECIMAL(10,2) NULL, HumidityLowerLowerLimit DECIMAL(10,2) NULL,
  HumidityUpperUpperLimit DECIMAL(10,2) NULL
);

CREATE TABLE IF NOT EXISTS EquipmentMasterWrite (
  EquipmentMasterWriteId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  EquipmentName VARCHAR(50) NOT NULL DEFAULT '',
  EquipmentId VARCHAR(50) NOT NULL DEFAULT '',
  EquipmentType VARCHAR(10) NOT NULL DEFAULT '',
  LogDatetime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  SettingParameterLabel VARCHAR(100) NOT NULL DEFAULT '',
  SettingParameterValue VARCHAR(100) NOT NULL DEFAULT '',
  SettingParameterType VARCHAR(50) NOT NULL DEFAULT '',
  Status VARCHAR(20) NOT NULL DEFAULT 'PENDING',
  StatusDescription VARCHAR(500) NOT NULL DEFAULT '',
  CompanyId BIGINT NOT NULL DEFAULT 0,
  CompanyCode VARCHAR(20) NOT NULL DEFAULT '',
  ModbusAddress VARCHAR(10) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS EquipmentMasterAuditTrail (
  EquipmentMasterAuditTrailId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL DEFAULT 0,
  EquipmentName VARCHAR(50) NOT NULL DEFAULT '',
  Parameter VARCHAR(150) NOT NULL DEFAULT '',
  ParameterOldValue VARCHAR(255) NOT NULL DEFAULT '',
  ParameterNewValue VARCHAR(255) NOT NULL DEFAULT '',
  Comments VARCHAR(255) NOT NULL DEFAULT '',
  UserName VARCHAR(100) NOT NULL DEFAULT '',
  LogDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS AlarmCodeLookUp (
  AlarmCodeLookUpId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentType VARCHAR(10) NOT NULL DEFAULT '',
  AlarmCode VARCHAR(20) NOT NULL DEFAULT '',
  AlarmDescription VARCHAR(250) NOT NULL DEFAULT '',
  ParameterNo VARCHAR(20) NOT NULL DEFAULT '',
  AlarmType VARCHAR(5) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS EquipmentAlarmConfig (
  EquipmentAlarmConfigId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  AlarmCodeLookUpId BIGINT NOT NULL,
  AlarmType VARCHAR(5) NOT NULL
);

CREATE TABLE IF NOT EXISTS EquipmentMasterLogReview (
  EquipmentMasterLogReviewId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  FromDateTime DATETIME NULL,
  ToDateTime DATETIME NULL,
  ReviewType VARCHAR(5) NOT NULL DEFAULT 'R',
  UserName VARCHAR(100) NOT NULL DEFAULT '',
  LogDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS EmailLog (
  EmailLogId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NULL,
  EmailDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  EmailFromAddress VARCHAR(250) NOT NULL DEFAULT '',
  EmailToAddress VARCHAR(1000) NOT NULL DEFAULT '',
  EmailSubject VARCHAR(250) NOT NULL DEFAULT '',
  EmailMessage LONGTEXT NOT NULL,
  EmailStatus TINYINT NOT NULL DEFAULT 0,
  EmailErrorDesc VARCHAR(1000) NOT NULL DEFAULT '',
  LoginName VARCHAR(100) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS SMSLog (
  SMSLogId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NULL,
  SMSDateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  MobileUserName VARCHAR(100) NOT NULL DEFAULT '',
  MobileNo VARCHAR(100) NOT NULL DEFAULT '',
  SMSMessage VARCHAR(1000) NOT NULL DEFAULT '',
  SMSStatus TINYINT NOT NULL DEFAULT 0,
  SMSErrorDesc VARCHAR(1000) NOT NULL DEFAULT '',
  LoginName VARCHAR(100) NOT NULL DEFAULT ''
);

-- The site's routes (CALVIVIO_DataLayer.RegisterRoutes): RouteDefaults is "Key=Value;Key=Value".
CREATE TABLE IF NOT EXISTS App_ProjectRoute (
  ProjectRouteId BIGINT AUTO_INCREMENT PRIMARY KEY,
  ProjectId INT NOT NULL DEFAULT 1,
  RouteName VARCHAR(100) NOT NULL UNIQUE,
  RouteUrl VARCHAR(200) NOT NULL,
  PhysicalFile VARCHAR(200) NOT NULL,
  RouteDefaults VARCHAR(500) NOT NULL DEFAULT ''
);

INSERT IGNORE INTO App_ProjectRoute (RouteName, RouteUrl, PhysicalFile) VALUES
  ('Login', 'Login', '~/Login.aspx');

INSERT INTO App_Company (BranchId, CompanyLevel, CompanyCode, CompanyName)
  SELECT 1, 1, '1', 'ICDAS' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM App_Company);
INSERT INTO App_ApplicationSetup (CompanyId)
  SELECT 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM App_ApplicationSetup);

DELIMITER $$

-- Dates arrive as text in the forms the callers write: 2026/12/15 6:07:00, 2026-Dec-15 06:07:00,
-- 2026-12-15 06:07:00, 15-12-2026 06:07:00.
DROP FUNCTION IF EXISTS ParseDateTime$$
CREATE FUNCTION ParseDateTime(p VARCHAR(40)) RETURNS DATETIME DETERMINISTIC
  RETURN IF(TRIM(p) = '', NULL, COALESCE(STR_TO_DATE(p, '%Y/%m/%d %H:%i:%s'), STR_TO_DATE(p, '%Y-%b-%d %H:%i:%s'),
                  STR_TO_DATE(p, '%Y-%m-%d %H:%i:%s'), STR_TO_DATE(p, '%d-%m-%Y %H:%i:%s')))$$

-- Moves a daily time to today, keeping the time of day.
DROP FUNCTION IF EXISTS TodayAt$$
CREATE FUNCTION TodayAt(p DATETIME) RETURNS DATETIME NOT DETERMINISTIC
  RETURN TIMESTAMP(CURDATE(), TIME(p))$$

DROP PROCEDURE IF EXISTS ApplicationSetup_CheckStatus$$
CREATE PROCEDURE ApplicationSetup_CheckStatus()
  SELECT s.EmailSystem, s.SMTPAuthentication, c.CompanyName, s.SMTPEmailSSL, s.SMTPEmail, s.SMTPAddress,
         s.SMTPUserName, s.SMTPPassword, s.SMTPEmailPort, s.EmailSignature, s.SMSOption, s.LoginType,
         s.DomainInformation
  FROM App_ApplicationSetup s LEFT JOIN App_Company c ON c.BranchId = s.CompanyId$$

DROP PROCEDURE IF EXISTS ApplicationSetup_SMSCheck$$
CREATE PROCEDURE ApplicationSetup_SMSCheck()
  SELECT CommunicationPort, Parity, BaudRate, DataBits, StopBits, SMSOption, SMSDelay
  FROM App_ApplicationSetup WHERE SMSOption = 0$$

DROP PROCEDURE IF EXISTS ApplicationSetup_BackupTime$$
CREATE PROCEDURE ApplicationSetup_BackupTime()
  SELECT BackupTime, BackupLocalPath, BackupRemotePath, HistoryRestoreDBPath, SynchRTCTime, BioSynchRTCTime
  FROM App_ApplicationSetup$$

DROP PROCEDURE IF EXISTS ApplicationSetup_BackupTime_Update$$
CREATE PROCEDURE ApplicationSetup_BackupTime_Update()
  UPDATE App_ApplicationSetup SET BackupTime = TodayAt(BackupTime)$$

DROP PROCEDURE IF EXISTS ApplicationSetup_SYNCTime_Update$$
CREATE PROCEDURE ApplicationSetup_SYNCTime_Update()
  UPDATE App_ApplicationSetup SET SynchRTCTime = TodayAt(SynchRTCTime)$$

DROP PROCEDURE IF EXISTS ApplicationSetup_BIOSYNCTime_Update$$
CREATE PROCEDURE ApplicationSetup_BIOSYNCTime_Update()
  UPDATE App_ApplicationSetup SET BioSynchRTCTime = TodayAt(BioSynchRTCTime)$$

-- TestEmailTimeDiff / TestSMSTimeDiff are 1 when a day has passed since the last test message
-- and there is someone to send it to.
DROP PROCEDURE IF EXISTS ApplicationSetup_TestEmailTime$$
CREATE PROCEDURE ApplicationSetup_TestEmailTime()
  SELECT IF(TestEmailAddress <> '' AND TIMESTAMPDIFF(DAY, TestEmailTime, NOW()) >= 1, 1, 0) AS TestEmailTimeDiff,
         TestEmailAddress, SMTPEmail
  FROM App_ApplicationSetup$$

DROP PROCEDURE IF EXISTS ApplicationSetup_TestEmailTime_Update$$
CREATE PROCEDURE ApplicationSetup_TestEmailTime_Update()
  UPDATE App_ApplicationSetup SET TestEmailTime = TodayAt(TestEmailTime)$$

DROP PROCEDURE IF EXISTS ApplicationSetup_TestSMSTime$$
CREATE PROCEDURE ApplicationSetup_TestSMSTime()
  SELECT IF(TestSMSMobileNo <> '' AND TIMESTAMPDIFF(DAY, TestSMSTime, NOW()) >= 1, 1, 0) AS TestSMSTimeDiff,
         TestSMSMobileNo
  FROM App_ApplicationSetup$$

DROP PROCEDURE IF EXISTS ApplicationSetup_TestSMSTime_Update$$
CREATE PROCEDURE ApplicationSetup_TestSMSTime_Update()
  UPDATE App_ApplicationSetup SET TestSMSTime = TodayAt(TestSMSTime)$$

-- A log-in is refused (ReturnId 1) while the user's last session is younger than SessionTime
-- minutes; otherwise it is recorded, for an active user (App_UserMaster). A log-out, or a call
-- with SessionTime 0 (the server service's clean-up of sessions older than six hours), removes the
-- user's session.
DROP PROCEDURE IF EXISTS App_Users_Login_Temp_List$$
CREATE PROCEDURE App_Users_Login_Temp_List(LoginName VARCHAR(100), strLoginName VARCHAR(100), LogType VARCHAR(100),
    SessionTime SMALLINT, OUT ReturnMessage VARCHAR(500), OUT ReturnId BIGINT)
BEGIN
  SET ReturnId = 0, ReturnMessage = '';
  IF LogType = 'LogIn' AND SessionTime > 0 THEN
    IF EXISTS (SELECT 1 FROM App_Users_Login_Temp t WHERE t.LoginName = LoginName
               AND TIMESTAMPDIFF(MINUTE, t.LoginDateTime, NOW()) < SessionTime) THEN
      SET ReturnId = 1, ReturnMessage = 'SESSION ACTIVE';
    ELSEIF EXISTS (SELECT 1 FROM App_UserMaster u WHERE u.LoginName = LoginName AND u.RecordStatus = 0) THEN
      DELETE FROM App_Users_Login_Temp WHERE App_Users_Login_Temp.LoginName = LoginName;
      INSERT INTO App_Users_Login_Temp (LoginName, LoginDateTime) VALUES (LoginName, NOW());
    END IF;
  ELSE
    DELETE FROM App_Users_Login_Temp WHERE App_Users_Login_Temp.LoginName = LoginName;
  END IF;
END$$

DROP PROCEDURE IF EXISTS App_UserMaster_AuditTrail$$
CREATE PROCEDURE App_UserMaster_AuditTrail(CompanyId BIGINT, txtUserName VARCHAR(100), Name VARCHAR(500),
    AuditTrail VARCHAR(500), TableName VARCHAR(100))
  INSERT INTO App_UserAuditTrail (CompanyId, UserName, Name, AuditTrail, TableName)
  VALUES (IFNULL(CompanyId, 0), IFNULL(txtUserName, ''), IFNULL(Name, ''), IFNULL(AuditTrail, ''), IFNULL(TableName, ''))$$

DROP PROCEDURE IF EXISTS UserAuditTrail_Manage$$
CREATE PROCEDURE UserAuditTrail_Manage(UserName VARCHAR(100), AuditTrail VARCHAR(500))
  INSERT INTO App_UserAuditTrail (UserName, AuditTrail) VALUES (IFNULL(UserName, ''), IFNULL(AuditTrail, ''))$$

DROP PROCEDURE IF EXISTS EquipmentMasterAuditTrail_Manage$$
CREATE PROCEDURE EquipmentMasterAuditTrail_Manage(EquipmentMasterId BIGINT, EquipmentName VARCHAR(50),
    Parameter VARCHAR(150), ParameterOldValue VARCHAR(255), ParameterNewValue VARCHAR(255), Comments VARCHAR(255),
    UserName VARCHAR(100), LogDateTime VARCHAR(40), OUT ReturnMessage VARCHAR(255))
BEGIN
  INSERT INTO EquipmentMasterAuditTrail (EquipmentMasterId, EquipmentName, Parameter, ParameterOldValue,
      ParameterNewValue, Comments, UserName, LogDateTime)
  VALUES (EquipmentMasterId,
      COALESCE(EquipmentName, (SELECT m.EquipmentName FROM EquipmentMaster m WHERE m.EquipmentMasterId = EquipmentMasterId), ''),
      IFNULL(Parameter, ''), IFNULL(ParameterOldValue, ''), IFNULL(ParameterNewValue, ''), IFNULL(Comments, ''),
      IFNULL(UserName, ''), COALESCE(ParseDateTime(LogDateTime), NOW()));
  SET ReturnMessage = 'SUCCESS';
END$$

-- 0 in any argument means all.
DROP PROCEDURE IF EXISTS EquipmentMaster_SynDate_ListData$$
CREATE PROCEDURE EquipmentMaster_SynDate_ListData(EquipmentMasterId BIGINT, CompanyId BIGINT, EquipmentStatus TINYINT)
  SELECT m.EquipmentMasterId, m.EquipmentName, m.EquipmentId, m.EquipmentType, m.BranchId, m.CompanyCode,
         m.DoorAccessType, m.BiometricIPAddress
  FROM EquipmentMaster m
  WHERE (IFNULL(EquipmentMasterId, 0) = 0 OR m.EquipmentMasterId = EquipmentMasterId)
    AND (IFNULL(CompanyId, 0) = 0 OR m.BranchId = CompanyId)
    AND (IFNULL(EquipmentStatus, 0) = 0 OR m.EquipmentStatus = EquipmentStatus)$$

-- Write requests of an equipment ('' for all) in a status ('P' pending, '' all).
DROP PROCEDURE IF EXISTS EquipmentMasterWrite_ListData$$
CREATE PROCEDURE EquipmentMasterWrite_ListData(EquipmentMasterId VARCHAR(20), CompanyId BIGINT, Status VARCHAR(5),
    SettingParameterType VARCHAR(50), FromDateTime VARCHAR(40), ToDateTime VARCHAR(40))
  SELECT w.EquipmentMasterWriteId, w.EquipmentMasterId, w.EquipmentName, w.EquipmentId, w.EquipmentType,
         w.LogDatetime, w.SettingParameterLabel, w.SettingParameterValue, w.SettingParameterType, w.Status,
         w.StatusDescription, w.CompanyId, w.CompanyCode, w.ModbusAddress
  FROM EquipmentMasterWrite w
  WHERE (IFNULL(EquipmentMasterId, '') = '' OR w.EquipmentMasterId = EquipmentMasterId)
    AND (IFNULL(Status, '') = '' OR (Status = 'P' AND w.Status = 'PENDING') OR w.Status = Status)
    AND (IFNULL(SettingParameterType, '') = '' OR w.SettingParameterType = SettingParameterType)
    AND (ParseDateTime(FromDateTime) IS NULL OR w.LogDatetime >= ParseDateTime(FromDateTime))
    AND (ParseDateTime(ToDateTime) IS NULL OR w.LogDatetime <= ParseDateTime(ToDateTime))$$

DROP PROCEDURE IF EXISTS AppCompany_Populate$$
CREATE PROCEDURE AppCompany_Populate(CompanyLevel TINYINT)
  SELECT c.BranchId AS CompanyId, c.CompanyName, c.CompanyCode, c.ArchiveEmailReminderDate
  FROM App_Company c WHERE IFNULL(CompanyLevel, 0) = 0 OR c.CompanyLevel = CompanyLevel$$

DROP PROCEDURE IF EXISTS App_Company_ListData$$
CREATE PROCEDURE App_Company_ListData(CompanyId BIGINT, CompanyLevel TINYINT)
  SELECT c.*, c.BranchId AS CompanyId, c.SupervisorEmailAdd AS SupervisorEmailAddress
  FROM App_Company c
  WHERE (IFNULL(CompanyId, 0) = 0 OR c.BranchId = CompanyId)
    AND (IFNULL(CompanyLevel, 0) = 0 OR c.CompanyLevel = CompanyLevel)$$

DROP PROCEDURE IF EXISTS AppCompany_SupervisorEmailTime_Update$$
CREATE PROCEDURE AppCompany_SupervisorEmailTime_Update(CompanyId BIGINT)
  UPDATE App_Company SET EmailTime = TodayAt(EmailTime) WHERE BranchId = CompanyId$$

-- Alarms still waiting for acknowledgement, for departments with supervisor addresses.
DROP PROCEDURE IF EXISTS EquipmentSupervisorEmail$$
CREATE PROCEDURE EquipmentSupervisorEmail()
  SELECT c.BranchId, c.EmailTime, m.EquipmentMasterId, m.EquipmentName, a.AlarmLogDateTime, a.AlarmEvent,
         c.SupervisorEmailAdd
  FROM EquipmentMasterAlarmAuditTrail a
  JOIN EquipmentMaster m ON m.EquipmentMasterId = a.EquipmentMasterId
  JOIN App_Company c ON c.BranchId = m.BranchId
  WHERE a.AcknowledgeStatus = 0 AND c.SupervisorEmailAdd <> ''
  ORDER BY c.BranchId, m.EquipmentMasterId, a.AlarmLogDateTime$$

-- Per equipment of the department, the end of its last reviewed period: logs after it wait.
DROP PROCEDURE IF EXISTS EquipmentSupervisorEmail_LogDateTime$$
CREATE PROCEDURE EquipmentSupervisorEmail_LogDateTime(CompanyId BIGINT)
  SELECT m.EquipmentMasterId, m.EquipmentName, MAX(r.ToDateTime) AS ToDateTime
  FROM EquipmentMaster m LEFT JOIN EquipmentMasterLogReview r ON r.EquipmentMasterId = m.EquipmentMasterId
  WHERE m.BranchId = CompanyId
  GROUP BY m.EquipmentMasterId, m.EquipmentName$$

-- Queues one message; EquipmentMasterId 0 marks a finished message that is sent as stored.
DROP PROCEDURE IF EXISTS EmailLog_ManageTestMail$$
CREATE PROCEDURE EmailLog_ManageTestMail(EquipmentMasterId BIGINT, EmailDateTime VARCHAR(40),
    EmailFromAddress VARCHAR(250), EmailToAddress VARCHAR(1000), EmailMessage LONGTEXT, EmailStatus TINYINT,
    EmailSubject VARCHAR(250), LoginName VARCHAR(100))
  INSERT INTO EmailLog (EquipmentMasterId, EmailDateTime, EmailFromAddress, EmailToAddress, EmailMessage,
      EmailStatus, EmailSubject, LoginName)
  VALUES (NULLIF(EquipmentMasterId, 0), COALESCE(ParseDateTime(EmailDateTime), NOW()), IFNULL(EmailFromAddress, ''),
      IFNULL(EmailToAddress, ''), IFNULL(EmailMessage, ''), IFNULL(EmailStatus, 0), IFNULL(EmailSubject, ''),
      IFNULL(LoginName, ''))$$

DROP PROCEDURE IF EXISTS SMSLog_ManageTestSMS$$
CREATE PROCEDURE SMSLog_ManageTestSMS(EquipmentMasterId BIGINT, SMSDateTime VARCHAR(40), MobileUserName VARCHAR(100),
    MobileNo VARCHAR(100), SMSMessage VARCHAR(1000), SMSStatus TINYINT, LoginName VARCHAR(100))
  INSERT INTO SMSLog (EquipmentMasterId, SMSDateTime, MobileUserName, MobileNo, SMSMessage, SMSStatus, LoginName)
  VALUES (NULLIF(EquipmentMasterId, 0), COALESCE(ParseDateTime(SMSDateTime), NOW()), IFNULL(MobileUserName, ''),
      IFNULL(MobileNo, ''), IFNULL(SMSMessage, ''), IFNULL(SMSStatus, 0), IFNULL(LoginName, ''))$$

DROP PROCEDURE IF EXISTS SMSLog_ListData$$
CREATE PROCEDURE SMSLog_ListData()
  SELECT SMSLogId, EquipmentMasterId, SMSDateTime, MobileUserName, MobileNo, SMSMessage
  FROM SMSLog WHERE SMSStatus = 0 ORDER BY SMSDateTime$$

-- Queues an alert e-mail for each new alarm-log row whose alarm the equipment is configured to
-- mail (EquipmentAlarmConfig, type E), to its department's alert addresses, when the
-- department's e-mail alerts are on (EmailStatus 0); then marks the rows as handled.
DROP PROCEDURE IF EXISTS EmailLog_Manage$$
CREATE PROCEDURE EmailLog_Manage()
BEGIN
  INSERT INTO EmailLog (EquipmentMasterId, EmailDateTime, EmailFromAddress, EmailToAddress, EmailSubject, EmailMessage)
  SELECT a.EquipmentMasterId, NOW(), s.SMTPEmail, c.AlertEmailAddress, CONCAT('Alarm: ', m.EquipmentName),
         CONCAT(m.EquipmentName, ' ~', a.AlarmEvent, ' ~', DATE_FORMAT(a.AlarmLogDateTime, '%d-%m-%Y %H:%i:%s'))
  FROM EquipmentMasterAlarmAuditTrail a
  JOIN EquipmentMaster m ON m.EquipmentMasterId = a.EquipmentMasterId
  JOIN App_Company c ON c.BranchId = m.BranchId
  JOIN App_ApplicationSetup s
  WHERE a.EmailStatus = 0 AND c.EmailStatus = 0 AND c.AlertEmailAddress <> ''
    AND EXISTS (SELECT 1 FROM EquipmentAlarmConfig e JOIN AlarmCodeLookUp l ON l.AlarmCodeLookUpId = e.AlarmCodeLookUpId
                WHERE e.EquipmentMasterId = a.EquipmentMasterId AND e.AlarmType = 'E' AND l.AlarmCode = a.AlarmCode);
  UPDATE EquipmentMasterAlarmAuditTrail SET EmailStatus = 1 WHERE EmailStatus = 0;
END$$

-- As EmailLog_Manage for SMS (type S): one message per mobile number of the department.
DROP PROCEDURE IF EXISTS SMSLog_Manage$$
CREATE PROCEDURE SMSLog_Manage()
BEGIN
  INSERT INTO SMSLog (EquipmentMasterId, SMSDateTime, MobileUserName, MobileNo, SMSMessage)
  SELECT a.EquipmentMasterId, NOW(), 'SYSTEM', TRIM(n.MobileNo),
         CONCAT(m.EquipmentName, ' ~', a.AlarmEvent, ' ~', DATE_FORMAT(a.AlarmLogDateTime, '%d-%m-%Y %H:%i:%s'))
  FROM EquipmentMasterAlarmAuditTrail a
  JOIN EquipmentMaster m ON m.EquipmentMasterId = a.EquipmentMasterId
  JOIN App_Company c ON c.BranchId = m.BranchId
  JOIN JSON_TABLE(CONCAT('["', REPLACE(c.MobileNo, ',', '","'), '"]'), '$[*]' COLUMNS (MobileNo VARCHAR(100) PATH '$')) n
  WHERE a.SMSStatus = 0 AND c.SMSStatus = 0 AND TRIM(n.MobileNo) <> ''
    AND EXISTS (SELECT 1 FROM EquipmentAlarmConfig e JOIN AlarmCodeLookUp l ON l.AlarmCodeLookUpId = e.AlarmCodeLookUpId
                WHERE e.EquipmentMasterId = a.EquipmentMasterId AND e.AlarmType = 'S' AND l.AlarmCode = a.AlarmCode);
  UPDATE EquipmentMasterAlarmAuditTrail SET SMSStatus = 1 WHERE SMSStatus = 0;
END$$

DROP PROCEDURE IF EXISTS App_ProjectRoute_List$$
CREATE PROCEDURE App_ProjectRoute_List(ProjectId INT)
  SELECT r.RouteName, r.RouteUrl, r.PhysicalFile, r.RouteDefaults FROM App_ProjectRoute r
  WHERE r.ProjectId = ProjectId ORDER BY r.ProjectRouteId$$

DELIMITER ;
