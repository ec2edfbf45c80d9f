-- ICDAS_3_0: the configuration pages (ICDAS_3_0/Configuration: component set hours, e-mail / SMS
-- alerts, equipment activation, documents; WELRANO_3_0/Configuration/DoorAccessUsers) and the two
-- equipment-list PDFs. MariaDB's dialect (SQL Server stand-in); safe to load more than once.
-- Procedure parameters shadow same-named columns: columns are always qualified. Tables of
-- ICDAS_3_0_Logs.sql and ICDAS_3_0_RealTime.sql (which load after this file) are only read or
-- written inside procedures.
USE ICDAS_3_0;

-- What the pages read of an equipment (EquipmentMaster_List returns every column): its log
-- interval (minutes), the banner and the user-name display of its biometric terminal.
ALTER TABLE EquipmentMaster
  ADD COLUMN IF NOT EXISTS EquipmnetLogRate INT NOT NULL DEFAULT 1,
  ADD COLUMN IF NOT EXISTS BiometricBannerText VARCHAR(100) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS DoorAccessUserNameDisplay VARCHAR(5) NOT NULL DEFAULT '';

-- The search grids of the pages: the equipment of the signed-in branch (door access: those with a
-- PLC or biometric door).
INSERT IGNORE INTO App_ProjectSearch (SearchCode, SearchQuery, SearchColumns, SearchDelete) VALUES
  ('ComponentSetHours', 'EquipmentMaster_Search#BranchId|sssBranchId|BigInt|0|I,EquipmentStatus|2|TinyInt|0|I',
   'Id@0@L,Total@0@L,Equipment Name@35@L,IP Address@20@L,Log Interval@15@C,Channels@12@C,Status@16@C', ''),
  ('EmailSmsAlert', 'EquipmentMaster_Search#BranchId|sssBranchId|BigInt|0|I,EquipmentStatus|2|TinyInt|0|I',
   'Id@0@L,Total@0@L,Equipment Name@35@L,IP Address@20@L,Log Interval@15@C,Channels@12@C,Status@16@C', ''),
  ('EquipmentDocument', 'EquipmentMaster_Search#BranchId|sssBranchId|BigInt|0|I,EquipmentStatus|2|TinyInt|0|I',
   'Id@0@L,Total@0@L,Equipment Name@35@L,IP Address@20@L,Log Interval@15@C,Channels@12@C,Status@16@C', ''),
  ('DoorAccessUsers', 'EquipmentMaster_Search#BranchId|sssBranchId|BigInt|0|I,EquipmentStatus|2|TinyInt|0|I,DoorAccessType|PB|NVarChar|5|I',
   'Id@0@L,Total@0@L,Equipment Name@35@L,IP Address@20@L,Log Interval@15@C,Channels@12@C,Status@16@C', '');

DELIMITER $$

-- The password check of a change (encrypted login name and password): ReturnId the user's id, or 0.
DROP PROCEDURE IF EXISTS UserMaster_LoginValidation$$
CREATE PROCEDURE UserMaster_LoginValidation(txtValidateLoginName VARCHAR(100), txtLoginPassword VARCHAR(100),
    OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  SET ReturnId = IFNULL((SELECT u.UserId FROM App_UserMaster u WHERE u.LoginName = txtValidateLoginName
                         AND u.LoginPassword = txtLoginPassword AND u.RecordStatus = 0), 0);
  SET ReturnMessage = IF(ReturnId > 0, 'VALID LOGIN', 'INVALID LOGIN PASSWORD');
END$$

-- The equipment for the search grids and the PDFs: Id, total, then the columns the PDFs read.
-- EquipmentStatus 0 active, 1 not active, 2 / none: all; DoorAccessType '' / none: all, else the
-- door types listed (P PLC, B biometric); SelectedRecord the ids chosen (',' or '@'), else the search.
DROP PROCEDURE IF EXISTS EquipmentMaster_Search$$
CREATE PROCEDURE EquipmentMaster_Search(PageIndex INT, PageSize BIGINT, SearchText VARCHAR(50), DoorAccessType VARCHAR(50),
    EquipmentStatus TINYINT, EquipmentType VARCHAR(20), BranchId BIGINT, SelectedRecord VARCHAR(4000))
BEGIN
  DECLARE v_Take BIGINT DEFAULT IFNULL(NULLIF(PageSize, 0), 100000);
  DECLARE v_Skip BIGINT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * v_Take;
  SELECT m.EquipmentMasterId, COUNT(*) OVER () AS TotalRecords, m.EquipmentName AS `Equipment Name`,
         m.EquipmentId AS `IP Address`, m.EquipmnetLogRate, m.ActiveChannel,
         IF(m.EquipmentStatus = 0, 'ACTIVE', 'NOT ACTIVE') AS RecordStatus
  FROM EquipmentMaster m
  WHERE (IFNULL(BranchId, 0) = 0 OR m.BranchId = BranchId)
    AND (IFNULL(EquipmentStatus, 2) = 2 OR m.EquipmentStatus = EquipmentStatus)
    AND (IFNULL(EquipmentType, '') = '' OR m.EquipmentType = EquipmentType)
    AND (IFNULL(DoorAccessType, '') = '' OR (m.DoorAccessType <> '' AND INSTR(DoorAccessType, m.DoorAccessType) > 0))
    AND IF(IFNULL(SelectedRecord, '') = '', IFNULL(SearchText, '') = '' OR m.EquipmentName LIKE CONCAT('%', SearchText, '%')
           OR m.EquipmentId LIKE CONCAT('%', SearchText, '%'), FIND_IN_SET(m.EquipmentMasterId, REPLACE(SelectedRecord, '@', ',')))
  ORDER BY m.EquipmentName LIMIT v_Skip, v_Take;
END$$

-- An equipment's running-hours components, in the columns of the set-hours grid.
DROP PROCEDURE IF EXISTS EquipmentComponentRunningHours_ListData$$
CREATE PROCEDURE EquipmentComponentRunningHours_ListData(EquipmentMasterId VARCHAR(10))
  SELECT r.EquipmentComponentRunningHoursId, r.EquipmentMasterId, r.ComponentRunningHoursId, r.RunHours,
         IFNULL(c.ComponentName, '') AS Name, r.SetRunHours
  FROM EquipmentComponentRunningHours r
  LEFT JOIN ComponentRunningHours c ON c.ComponentRunningHoursId = r.ComponentRunningHoursId
  WHERE r.EquipmentMasterId = EquipmentMasterId
  ORDER BY r.ComponentRunningHoursId$$

-- Sets a component's hours, with the change in the equipment's audit trail.
DROP PROCEDURE IF EXISTS EquipmentComponentRunningHours_Update$$
CREATE PROCEDURE EquipmentComponentRunningHours_Update(EquipmentComponentRunningHoursId BIGINT, EquipmentMasterId BIGINT,
    ComponentRunningHoursId BIGINT, SetRunHours BIGINT, EquipmentName VARCHAR(50), Name VARCHAR(100),
    LoginComments VARCHAR(255), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  INSERT INTO EquipmentMasterAuditTrail (EquipmentMasterId, EquipmentName, Parameter, ParameterOldValue, ParameterNewValue, Comments, UserName)
    SELECT r.EquipmentMasterId, IFNULL(EquipmentName, ''), CONCAT('SET RUN HOURS ', IFNULL(Name, '')), r.SetRunHours,
           IFNULL(SetRunHours, 0), IFNULL(LoginComments, ''), IFNULL(UserName, '')
    FROM EquipmentComponentRunningHours r WHERE r.EquipmentComponentRunningHoursId = EquipmentComponentRunningHoursId;
  UPDATE EquipmentComponentRunningHours r SET r.SetRunHours = IFNULL(SetRunHours, 0)
  WHERE r.EquipmentComponentRunningHoursId = EquipmentComponentRunningHoursId;
  SET ReturnId = EquipmentComponentRunningHoursId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
END$$

-- The alarm codes of an equipment type, for the e-mail and SMS grids.
DROP PROCEDURE IF EXISTS AlarmCodeLkUp_Populate$$
CREATE PROCEDURE AlarmCodeLkUp_Populate(Equipmenttype VARCHAR(10))
  SELECT l.AlarmCodeLookUpId, l.AlarmCode, l.AlarmDescription, l.AlarmType
  FROM AlarmCodeLookUp l WHERE l.EquipmentType = Equipmenttype
  ORDER BY l.AlarmCodeLookUpId$$

-- The codes an equipment alerts on: AlarmType E e-mail, S SMS.
DROP PROCEDURE IF EXISTS EquipmentAlarmConfig_List$$
CREATE PROCEDURE EquipmentAlarmConfig_List(RecordKeyId BIGINT)
  SELECT c.EquipmentAlarmConfigId, c.EquipmentMasterId, c.AlarmCodeLookUpId, c.AlarmType
  FROM EquipmentAlarmConfig c WHERE c.EquipmentMasterId = RecordKeyId$$

DROP PROCEDURE IF EXISTS EquipmentAlarmConfig_Delete$$
CREATE PROCEDURE EquipmentAlarmConfig_Delete(EquipmentMasterId BIGINT, AlarmType VARCHAR(5),
    OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  DELETE c FROM EquipmentAlarmConfig c WHERE c.EquipmentMasterId = EquipmentMasterId AND c.AlarmType = AlarmType;
  SET ReturnId = ROW_COUNT(), ReturnMessage = 'RECORDS DELETED SUCCESSFULLY';
END$$

-- Adds one alert code of an equipment.
DROP PROCEDURE IF EXISTS AlarmCodeLookUp_Manage$$
CREATE PROCEDURE AlarmCodeLookUp_Manage(EquipmentMasterId BIGINT, AlarmCodeLookUpId BIGINT, AlarmType VARCHAR(5),
    hdnLoginComments VARCHAR(255), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  INSERT INTO EquipmentAlarmConfig (EquipmentMasterId, AlarmCodeLookUpId, AlarmType)
  VALUES (EquipmentMasterId, AlarmCodeLookUpId, AlarmType);
  SET ReturnId = LAST_INSERT_ID(), ReturnMessage = 'RECORDS ADDED / UPDATED SUCCESSFULLY';
END$$

-- Activates (0) or deactivates (1) an equipment, with the change in its audit trail.
DROP PROCEDURE IF EXISTS EquipmentStatus_Update$$
CREATE PROCEDURE EquipmentStatus_Update(EquipmentMasterId BIGINT, EquipmentName VARCHAR(100), EquipmentIP VARCHAR(100),
    EquipmentStatus VARCHAR(100), LoginComments VARCHAR(255), ParameterOldValue VARCHAR(100), Username VARCHAR(100),
    OUT ReturnMessage VARCHAR(1000), OUT ReturnId BIGINT)
BEGIN
  UPDATE EquipmentMaster m SET m.EquipmentStatus = EquipmentStatus WHERE m.EquipmentMasterId = EquipmentMasterId;
  INSERT INTO EquipmentMasterAuditTrail (EquipmentMasterId, EquipmentName, Parameter, ParameterOldValue, ParameterNewValue, Comments, UserName)
  VALUES (EquipmentMasterId, IFNULL(EquipmentName, ''), 'EQUIPMENT STATUS', IF(ParameterOldValue = '0', 'ACTIVE', 'NOT ACTIVE'),
          IF(EquipmentStatus = '0', 'ACTIVE', 'NOT ACTIVE'), IFNULL(LoginComments, ''), IFNULL(Username, ''));
  SET ReturnId = EquipmentMasterId, ReturnMessage = 'EQUIPMENT STATUS UPDATED SUCCESSFULLY';
END$$

-- How many pieces of equipment of the branch are active.
DROP PROCEDURE IF EXISTS EquipmentMaster_CheckActiveEquipment$$
CREATE PROCEDURE EquipmentMaster_CheckActiveEquipment(hdnBranchId BIGINT)
  SELECT COUNT(*) AS ActiveEquipment FROM EquipmentMaster m WHERE m.BranchId = hdnBranchId AND m.EquipmentStatus = 0$$

-- Stores an equipment's door-access users (names and card numbers as comma lists, each ending in a
-- comma), its terminal's address, banner and user-name display, with the change in its audit trail.
DROP PROCEDURE IF EXISTS DoorAccessUsers_Update$$
CREATE PROCEDURE DoorAccessUsers_Update(EquipmentMasterId BIGINT, EquipmentName VARCHAR(50), DoorAccessType VARCHAR(5),
    EquipmentNewAccessUserName VARCHAR(1000), EquipmentNewAccessUserCode VARCHAR(1000), EquipmentOldAccessUserName VARCHAR(1000),
    EquipmentOldAccessUserCode VARCHAR(1000), BiometricBannerText VARCHAR(1000), BiometricIPAddress VARCHAR(1000),
    DoorAccessUserNameDisplay VARCHAR(200), LoginComments VARCHAR(255), Username VARCHAR(100),
    OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  UPDATE EquipmentMaster m SET m.EquipmentAccessUserName = IFNULL(EquipmentNewAccessUserName, ''),
      m.EquipmentAccessUserCode = IFNULL(EquipmentNewAccessUserCode, ''), m.BiometricBannerText = IFNULL(BiometricBannerText, ''),
      m.BiometricIPAddress = IFNULL(BiometricIPAddress, ''), m.DoorAccessUserNameDisplay = IFNULL(DoorAccessUserNameDisplay, '')
  WHERE m.EquipmentMasterId = EquipmentMasterId;
  INSERT INTO EquipmentMasterAuditTrail (EquipmentMasterId, EquipmentName, Parameter, ParameterOldValue, ParameterNewValue, Comments, UserName)
  VALUES (EquipmentMasterId, IFNULL(EquipmentName, ''), 'DOOR ACCESS USERS', LEFT(IFNULL(EquipmentOldAccessUserName, ''), 255),
          LEFT(IFNULL(EquipmentNewAccessUserName, ''), 255), IFNULL(LoginComments, ''), IFNULL(Username, ''));
  SET ReturnId = EquipmentMasterId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
END$$

DELIMITER ;
