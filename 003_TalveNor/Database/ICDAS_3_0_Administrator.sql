-- Administrator pages (ICDAS_3_0/Administrator): application setup, company. MariaDB dialect, loads twice.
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

-- The company's name and address (Company.aspx: the record shown, company 1); its logo is a file in ~/CompanyLogo.
DROP PROCEDURE IF EXISTS Company_Manage$$
CREATE PROCEDURE Company_Manage(hdnRecordKeyId BIGINT, CompanyId BIGINT, CompanyName VARCHAR(100), CompanyAddress VARCHAR(255),
  RecordStatus TINYINT, LoginName VARCHAR(100), OUT ReturnMessage VARCHAR(500), OUT ReturnId BIGINT)
BEGIN
  UPDATE App_Company c SET c.CompanyName = CompanyName, c.CompanyAddress = IFNULL(CompanyAddress, ''),
    c.ModifiedBy = IFNULL(LoginName, ''), c.ModifiedOn = NOW()
  WHERE c.BranchId = hdnRecordKeyId;
  SET ReturnId = hdnRecordKeyId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
END$$

DELIMITER ;

-- System diagnosis (SystemDiagnosis.aspx). The communication groups and the equipment lists are
-- shared with the real-time pages: created only when no other file has made them.
DELIMITER $$

CREATE PROCEDURE IF NOT EXISTS CommGroup_Populate(AccessibleCompanyIds VARCHAR(4000))
  SELECT c.CompanyCode, c.CompanyName FROM App_Company c
  WHERE c.CompanyLevel IN (1, 2) AND (IFNULL(AccessibleCompanyIds, '') = '' OR FIND_IN_SET(c.BranchId, AccessibleCompanyIds)
        OR FIND_IN_SET(c.GroupId, AccessibleCompanyIds))
  GROUP BY c.CompanyCode, c.CompanyName ORDER BY c.CompanyName$$

CREATE PROCEDURE IF NOT EXISTS EquipmentMaster_Populate(EquipmentStatus BIGINT, BranchId BIGINT)
  SELECT e.EquipmentMasterId AS Equipmentmasterid, e.EquipmentName FROM EquipmentMaster e
  WHERE (EquipmentStatus IS NULL OR e.EquipmentStatus = EquipmentStatus)
    AND (IFNULL(BranchId, 0) = 0 OR e.BranchId = BranchId
         OR e.BranchId IN (SELECT d.BranchId FROM App_Company d WHERE d.GroupId = BranchId)
         OR e.CompanyCode IN (SELECT g.CompanyCode FROM App_Company g WHERE g.BranchId = BranchId))
  ORDER BY e.EquipmentName$$

DROP PROCEDURE IF EXISTS EquipmentMasterLog_LastLogDateTime$$
CREATE PROCEDURE EquipmentMasterLog_LastLogDateTime(EquipmentMasterId BIGINT)
  SELECT MAX(l.LogDateTime) AS LogDateTime FROM EquipmentMasterLog l WHERE l.EquipmentMasterId = EquipmentMasterId
  HAVING MAX(l.LogDateTime) IS NOT NULL$$

DROP PROCEDURE IF EXISTS EquipmentMasterAlarmLog_LastLogDateTime$$
CREATE PROCEDURE EquipmentMasterAlarmLog_LastLogDateTime(EquipmentMasterId BIGINT)
  SELECT MAX(a.AlarmLogDateTime) AS AlarmLogDateTime FROM EquipmentMasterAlarmAuditTrail a WHERE a.EquipmentMasterId = EquipmentMasterId
  HAVING MAX(a.AlarmLogDateTime) IS NOT NULL$$

DELIMITER ;

-- Departments (Department.aspx): App_Company rows of CompanyLevel 3 under a business unit or company
-- (GroupId), each with the alarm events it is told of and their type (A alarm, E event).
CREATE TABLE IF NOT EXISTS App_Company_AlarmEvent (
  AlarmEventId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyId BIGINT NOT NULL,
  AlarmCodeLookUpId BIGINT NOT NULL,
  AlarmType VARCHAR(2) NOT NULL DEFAULT 'A',
  ModifiedBy VARCHAR(100) NOT NULL DEFAULT '',
  ModifiedOn DATETIME NULL,
  UNIQUE KEY UX_App_Company_AlarmEvent (CompanyId, AlarmCodeLookUpId)
);

INSERT IGNORE INTO App_ProjectSearch (SearchCode, SearchQuery, SearchColumns, SearchDelete) VALUES
  ('Department', 'App_Company_Search#CompanyLevel|3|TinyInt|0|I',
   'Id@0@L,Total@0@L,Name@40@L,Code@20@L,Belongs To@30@L',
   'App_Company_Delete#RecordIds|@Col1|NVarChar|4000|I,CompanyLevel|3|TinyInt|0|I,UserName|sssLoginName|NVarChar|100|I');

DELIMITER $$

DROP PROCEDURE IF EXISTS Department_List$$
CREATE PROCEDURE Department_List(RecordKeyId BIGINT, CompanyLevel TINYINT)
  SELECT c.*, c.BranchId AS CompanyId FROM App_Company c WHERE c.BranchId = RecordKeyId AND c.CompanyLevel = 3$$

DROP PROCEDURE IF EXISTS Department_Manage$$
CREATE PROCEDURE Department_Manage(hdnRecordKeyId BIGINT, CompanyId BIGINT, CompanyLevel TINYINT, GroupId BIGINT,
  CompanyName VARCHAR(100), HeaderNote VARCHAR(250), FooterNote VARCHAR(250), AchiveMonth TINYINT, EmailStatus TINYINT,
  EmailAlertDelay SMALLINT, AlertEmailAddress VARCHAR(1000), EmailTime VARCHAR(100), SupervisorEmailAdd VARCHAR(1000),
  SMSStatus TINYINT, SMSAlertDelay SMALLINT, MobileUserName VARCHAR(1000), MobileNo VARCHAR(1000), LoginName VARCHAR(100),
  OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  DECLARE v_Id BIGINT DEFAULT IFNULL(hdnRecordKeyId, 0);
  IF EXISTS (SELECT 1 FROM App_Company d WHERE d.CompanyLevel = 3 AND d.GroupId = GroupId AND d.CompanyName = CompanyName
             AND d.BranchId <> v_Id) THEN
    SET ReturnMessage = 'DEPARTMENT ALREADY EXISTS', ReturnId = v_Id;
  ELSE
    IF v_Id = 0 THEN
      INSERT INTO App_Company (CompanyLevel, GroupId, CompanyCode, CompanyName)
        SELECT 3, GroupId, IFNULL((SELECT g.CompanyCode FROM App_Company g WHERE g.BranchId = GroupId), ''), CompanyName;
      SET v_Id = LAST_INSERT_ID();
    END IF;
    UPDATE App_Company c SET c.GroupId = GroupId, c.CompanyName = CompanyName, c.HeaderNote = IFNULL(HeaderNote, ''),
      c.FooterNote = IFNULL(FooterNote, ''), c.AchiveMonth = IFNULL(AchiveMonth, 0), c.EmailStatus = IFNULL(EmailStatus, 1),
      c.EmailAlertDelay = IFNULL(EmailAlertDelay, 0), c.AlertEmailAddress = IFNULL(AlertEmailAddress, ''),
      c.EmailTime = IFNULL(STR_TO_DATE(EmailTime, '%Y/%m/%d %H:%i'), c.EmailTime), c.SupervisorEmailAdd = IFNULL(SupervisorEmailAdd, ''),
      c.SMSStatus = IFNULL(SMSStatus, 1), c.SMSAlertDelay = IFNULL(SMSAlertDelay, 0), c.MobileUserName = IFNULL(MobileUserName, ''),
      c.MobileNo = IFNULL(MobileNo, ''), c.ModifiedBy = IFNULL(LoginName, ''), c.ModifiedOn = NOW()
    WHERE c.BranchId = v_Id AND c.CompanyLevel = 3;
    SET ReturnMessage = 'RECORDS ADDED / UPDATED SUCCESSFULLY', ReturnId = v_Id;
  END IF;
END$$

-- Every alarm code for the department, with its saved type (the code's own type until saved).
DROP PROCEDURE IF EXISTS App_Company_AlarmEvent_List$$
CREATE PROCEDURE App_Company_AlarmEvent_List(RecordKeyId VARCHAR(10))
  SELECT IFNULL(e.AlarmEventId, 0) AS AlarmEventId, CAST(RecordKeyId AS SIGNED) AS CompanyId, l.AlarmCodeLookUpId,
         l.EquipmentType, l.AlarmCode, l.AlarmDescription, IF(IFNULL(e.AlarmType, l.AlarmType) = 'E', 'E', 'A') AS AlarmType
  FROM AlarmCodeLookUp l
  LEFT JOIN App_Company_AlarmEvent e ON e.AlarmCodeLookUpId = l.AlarmCodeLookUpId AND e.CompanyId = CAST(RecordKeyId AS SIGNED)
  ORDER BY l.EquipmentType, l.AlarmCodeLookUpId$$

DROP PROCEDURE IF EXISTS App_Company_AlarmEvent_Update$$
CREATE PROCEDURE App_Company_AlarmEvent_Update(AlarmEventId BIGINT, CompanyId BIGINT, AlarmCodeLookUpId BIGINT,
  AlarmType VARCHAR(2), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  INSERT INTO App_Company_AlarmEvent (CompanyId, AlarmCodeLookUpId, AlarmType, ModifiedBy, ModifiedOn)
    VALUES (CompanyId, AlarmCodeLookUpId, IFNULL(AlarmType, 'A'), IFNULL(UserName, ''), NOW())
    ON DUPLICATE KEY UPDATE AlarmType = VALUES(AlarmType), ModifiedBy = VALUES(ModifiedBy), ModifiedOn = NOW();
  SET ReturnId = (SELECT e.AlarmEventId FROM App_Company_AlarmEvent e WHERE e.CompanyId = CompanyId AND e.AlarmCodeLookUpId = AlarmCodeLookUpId),
      ReturnMessage = 'RECORDS ADDED / UPDATED SUCCESSFULLY';
END$$

-- The departments for the report: the ones chosen (ids joined by ',' or '@'), else those the search finds.
DROP PROCEDURE IF EXISTS Department_Search$$
CREATE PROCEDURE Department_Search(PageIndex INT, PageSize BIGINT, SearchText VARCHAR(50), CompanyLevel TINYINT, SelectedRecord VARCHAR(4000))
BEGIN
  DECLARE v_Skip BIGINT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * IFNULL(NULLIF(PageSize, 0), 100000);
  DECLARE v_Take BIGINT DEFAULT IFNULL(NULLIF(PageSize, 0), 100000);
  SELECT c.BranchId, c.CompanyName, c.CompanyCode, IFNULL(g.CompanyName, '') AS CompanyGroup
  FROM App_Company c LEFT JOIN App_Company g ON g.BranchId = c.GroupId
  WHERE c.CompanyLevel = IFNULL(CompanyLevel, 3)
    AND (IF(IFNULL(SelectedRecord, '') = '', IFNULL(SearchText, '') = '' OR c.CompanyName LIKE CONCAT('%', SearchText, '%')
         OR c.CompanyCode LIKE CONCAT('%', SearchText, '%'), FIND_IN_SET(c.BranchId, REPLACE(SelectedRecord, '@', ','))))
  ORDER BY c.CompanyName LIMIT v_Skip, v_Take;
END$$

DELIMITER ;

-- The backup page's setup row ("Execute ApplicationSetup_ListData", no argument: the first row).
DELIMITER $$
DROP PROCEDURE IF EXISTS ApplicationSetup_ListData$$
CREATE PROCEDURE ApplicationSetup_ListData(ApplicationSetupId BIGINT)
  SELECT s.* FROM App_ApplicationSetup s
  WHERE IFNULL(ApplicationSetupId, 0) = 0 OR s.ApplicationSetupId = ApplicationSetupId
  ORDER BY s.ApplicationSetupId LIMIT 1$$
DELIMITER ;

-- Business units (BusinessUnitMaster.aspx): App_Company rows of CompanyLevel 2 under the company
-- (GroupId), each a communication group whose code the local service runs under. The activation
-- shown is the activation check's (Company_Activation_Update in ICDAS_3_0_Service.sql): no key is
-- made here, and a key entered counts only once the local service's check has passed it.
INSERT IGNORE INTO App_ProjectSearch (SearchCode, SearchQuery, SearchColumns, SearchDelete) VALUES
  ('BusinessUnitMaster', 'App_Company_Search#CompanyLevel|2|TinyInt|0|I',
   'Id@0@L,Total@0@L,Name@40@L,Code@20@L,Belongs To@30@L',
   'App_Company_Delete#RecordIds|@Col1|NVarChar|4000|I,CompanyLevel|2|TinyInt|0|I,UserName|sssLoginName|NVarChar|100|I');

DELIMITER $$

DROP PROCEDURE IF EXISTS Company_List$$
CREATE PROCEDURE Company_List(RecordKeyId BIGINT, CompanyLevel TINYINT)
  SELECT c.BranchId AS CompanyId, c.CompanyName, c.CompanyCode, c.SoftKey, c.ActivationKey,
         c.ActivationStatus AS ActivationRemainingTime
  FROM App_Company c WHERE c.BranchId = RecordKeyId AND c.CompanyLevel = CompanyLevel$$

-- A new business unit's code is its id. A changed activation key waits for the next check.
DROP PROCEDURE IF EXISTS CommGroup_Manage$$
CREATE PROCEDURE CommGroup_Manage(hdnRecordKeyId BIGINT, CompanyId BIGINT, CompanyLevel TINYINT, CompanyName VARCHAR(200),
  GroupId BIGINT, ActivationKey VARCHAR(200), LoginName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  DECLARE v_Id BIGINT DEFAULT IFNULL(hdnRecordKeyId, 0);
  IF EXISTS (SELECT 1 FROM App_Company d WHERE d.CompanyLevel = CompanyLevel AND d.CompanyName = CompanyName AND d.BranchId <> v_Id) THEN
    SET ReturnMessage = 'BUSINESS UNIT ALREADY EXISTS', ReturnId = v_Id;
  ELSE
    IF v_Id = 0 THEN
      INSERT INTO App_Company (CompanyLevel, GroupId, CompanyName) VALUES (CompanyLevel, IFNULL(GroupId, 0), CompanyName);
      SET v_Id = LAST_INSERT_ID();
      UPDATE App_Company c SET c.CompanyCode = v_Id WHERE c.BranchId = v_Id;
    END IF;
    UPDATE App_Company c SET c.CompanyName = CompanyName,
      c.ActivationStatus = IF(c.ActivationKey = IFNULL(ActivationKey, ''), c.ActivationStatus, 0),
      c.ActivationKey = IFNULL(ActivationKey, ''), c.ModifiedBy = IFNULL(LoginName, ''), c.ModifiedOn = NOW()
    WHERE c.BranchId = v_Id AND c.CompanyLevel = CompanyLevel;
    SET ReturnMessage = 'RECORDS ADDED / UPDATED SUCCESSFULLY', ReturnId = v_Id;
  END IF;
END$$

-- The business units for the report: the ones chosen (ids joined by ',' or '@'), else those the search
-- finds; Department_Search on level 2.
DROP PROCEDURE IF EXISTS CommGroup_Search$$
CREATE PROCEDURE CommGroup_Search(PageIndex INT, PageSize BIGINT, SearchText VARCHAR(50), CompanyLevel TINYINT, SelectedRecord VARCHAR(4000))
  CALL Department_Search(PageIndex, PageSize, SearchText, IFNULL(CompanyLevel, 2), SelectedRecord)$$

DELIMITER ;
