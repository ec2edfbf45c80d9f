-- ICDAS_3_0: what the site's web service (Web_Service/EquipmentWebService.asmx) reads and stores
-- for the local service (001) and the server service (002): equipment types, parameters, IO status
-- defaults, the procedures behind the web methods, and the seed equipment a run polls.
-- MariaDB's dialect (SQL Server stand-in); loads after ICDAS_3_0.sql and ICDAS_3_0_Logs.sql;
-- safe to load more than once. Procedure parameters shadow same-named columns: columns are
-- always qualified.
USE ICDAS_3_0;

-- EquipmentTypeGroup picks what 001 reads from a controller (HC: temperature/humidity pairs);
-- EquipmentPLCCode is the controller's registers 0 and 1 joined ("3" and "1" give "31").
CREATE TABLE IF NOT EXISTS EquipmentType (
  EquipmentTypeId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentType VARCHAR(10) NOT NULL UNIQUE,
  EquipmentTypeName VARCHAR(100) NOT NULL DEFAULT '',
  EquipmentTypeGroup VARCHAR(10) NOT NULL DEFAULT '',
  EquipmentPLCCode VARCHAR(10) NOT NULL DEFAULT ''
);

-- The channels of an equipment in the controller's order (ParameterOrder 1, 2, ...; for paired
-- types temperature then humidity). ParameterResolution: 1 tenths, 2 hundredths, ...
-- ParameterAxis: 0 the chart's left axis, 1 the right.
CREATE TABLE IF NOT EXISTS EquipmentMasterParameter (
  EquipmentMasterParameterId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  ParameterOrder INT NOT NULL DEFAULT 1,
  ParameterName VARCHAR(100) NOT NULL DEFAULT '',
  ParameterType VARCHAR(5) NOT NULL DEFAULT '',
  ParameterUnit VARCHAR(20) NOT NULL DEFAULT '',
  ParameterAxis TINYINT NOT NULL DEFAULT 0,
  ParameterColorCode VARCHAR(10) NOT NULL DEFAULT '',
  ParameterResolution TINYINT NOT NULL DEFAULT 1,
  KEY IX_EquipmentMasterParameter_Equipment (EquipmentMasterId, ParameterOrder)
);

-- The IO points of a type group (001 clsPollEquipment.IoStatus.vb: IOStatusId 1 to 39) and the value
-- each shows until the controller is read.
CREATE TABLE IF NOT EXISTS IOStatus (
  EquipmentTypeGroup VARCHAR(10) NOT NULL,
  IOStatusId INT NOT NULL,
  IOName VARCHAR(100) NOT NULL DEFAULT '',
  IODefaultValue VARCHAR(20) NOT NULL DEFAULT '',
  PRIMARY KEY (EquipmentTypeGroup, IOStatusId)
);

DELIMITER $$

-- The equipment of a company (CompanyId: its code, 001's CommCode), or one of them
-- (EquipmentMasterId, 0 for all), with its type group and its first two channels.
DROP PROCEDURE IF EXISTS EquipmentMaster_List_Service$$
CREATE PROCEDURE EquipmentMaster_List_Service(CompanyId VARCHAR(20), EquipmentMasterId BIGINT)
  SELECT m.EquipmentMasterId, m.EquipmentId, m.EquipmentName, m.EquipmentType, t.EquipmentTypeGroup,
         m.ActiveChannel, m.DoorAccessType, m.BiometricIPAddress, m.EquipmentAccessUserName,
         m.EquipmentAccessUserCode, m.BranchId, m.CompanyCode, m.EquipmentOnlineStatus,
         m.TempratureSetValue, m.TempratureLowerLimit, m.TempratureUpperLimit, m.TempratureLowerLowerLimit,
         m.TempratureUpperUpperLimit, m.HumiditySetValue, m.HumidityLowerLimit, m.HumidityUpperLimit,
         m.HumidityLowerLowerLimit, m.HumidityUpperUpperLimit,
         (SELECT p.EquipmentMasterParameterId FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 1 LIMIT 1) AS ParameterId1,
         (SELECT p.EquipmentMasterParameterId FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 2 LIMIT 1) AS ParameterId2,
         (SELECT p.ParameterType FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 2 LIMIT 1) AS ParameterType2
  FROM EquipmentMaster m LEFT JOIN EquipmentType t ON t.EquipmentType = m.EquipmentType
  WHERE m.CompanyCode = CompanyId
    AND (IFNULL(EquipmentMasterId, 0) = 0 OR m.EquipmentMasterId = EquipmentMasterId)
  ORDER BY m.EquipmentMasterId$$

-- An equipment's channels; rowNum counts them from 1 (001 finds an alarm's channel by it).
-- ParameterAxis 2 gives both axes.
DROP PROCEDURE IF EXISTS EquipmentMasterParameter_ListData_Service$$
CREATE PROCEDURE EquipmentMasterParameter_ListData_Service(EquipmentMasterId BIGINT, ParameterAxis TINYINT)
  SELECT ROW_NUMBER() OVER (ORDER BY p.ParameterOrder, p.EquipmentMasterParameterId) AS rowNum,
         p.EquipmentMasterParameterId, p.EquipmentMasterId, p.ParameterName, p.ParameterType, p.ParameterUnit,
         p.ParameterAxis, p.ParameterColorCode, p.ParameterResolution
  FROM EquipmentMasterParameter p
  WHERE p.EquipmentMasterId = EquipmentMasterId
    AND (IFNULL(ParameterAxis, 2) = 2 OR p.ParameterAxis = ParameterAxis)
  ORDER BY p.ParameterOrder, p.EquipmentMasterParameterId$$

DROP PROCEDURE IF EXISTS IOStatus_Service$$
CREATE PROCEDURE IOStatus_Service(EquipmentTypeGroup VARCHAR(10))
  SELECT s.IOStatusId, s.IOName, s.IODefaultValue FROM IOStatus s
  WHERE s.EquipmentTypeGroup = EquipmentTypeGroup ORDER BY s.IOStatusId$$

-- The alarm codes of a type group (AlarmCodeLookUp.EquipmentType holds the group 001 asks by).
-- The company code 001 sends with it does not narrow them.
DROP PROCEDURE IF EXISTS EquipmentMasterAlarmLookUp_Service$$
CREATE PROCEDURE EquipmentMasterAlarmLookUp_Service(EquipmentTypeGroup VARCHAR(10))
  SELECT l.AlarmCodeLookUpId, l.AlarmCode, l.AlarmDescription, l.ParameterNo, l.AlarmType
  FROM AlarmCodeLookUp l WHERE l.EquipmentType = EquipmentTypeGroup ORDER BY l.AlarmCodeLookUpId$$

-- Equipment types by type ('' for all) and by controller code ('' for all).
DROP PROCEDURE IF EXISTS EquipmentType_List$$
CREATE PROCEDURE EquipmentType_List(EquipmentType VARCHAR(10), EquipmentPLCCode VARCHAR(10))
  SELECT t.EquipmentTypeId, t.EquipmentType, t.EquipmentTypeName, t.EquipmentTypeGroup, t.EquipmentPLCCode
  FROM EquipmentType t
  WHERE (IFNULL(EquipmentType, '') = '' OR t.EquipmentType = EquipmentType)
    AND (IFNULL(EquipmentPLCCode, '') = '' OR t.EquipmentPLCCode = EquipmentPLCCode)
  ORDER BY t.EquipmentTypeId$$

-- The local service's activation check for its company (hdnRecordKeyId: the company code). The
-- machine key it sends is kept for the site's company page; the answer is the activation key
-- stored for the company, empty until one is given there.
DROP PROCEDURE IF EXISTS Company_Activation$$
CREATE PROCEDURE Company_Activation(hdnRecordKeyId VARCHAR(20), SoftKey VARCHAR(200))
BEGIN
  IF IFNULL(SoftKey, '') <> '' THEN
    UPDATE App_Company c SET c.SoftKey = SoftKey WHERE c.CompanyCode = hdnRecordKeyId;
  END IF;
  SELECT c.ActivationKey FROM App_Company c WHERE c.CompanyCode = hdnRecordKeyId;
END$$

-- Records the check's result (strValue 1 valid, 0 not); the web method answers the rows matched.
DROP PROCEDURE IF EXISTS Company_Activation_Update$$
CREATE PROCEDURE Company_Activation_Update(hdnRecordKeyId VARCHAR(20), strValue VARCHAR(5))
  UPDATE App_Company c SET c.ActivationStatus = IF(strValue = '1', 1, 0) WHERE c.CompanyCode = hdnRecordKeyId$$

-- The site's user group of a directory group name.
DROP PROCEDURE IF EXISTS LDAP_Service$$
CREATE PROCEDURE LDAP_Service(UserGroup VARCHAR(100))
  SELECT g.UserGroupId, g.UserGroupName FROM App_UserGroup g WHERE g.UserGroupName = UserGroup$$

-- The settings 001 read from a controller (clsPollService.vb EquipmentDetails: one parameter per
-- Name/Values row, hdnRecordKeyId the equipment): the ones the equipment list gives back are
-- stored, a missing or empty one keeps its value. Values are text as 001 formats them ("25.3 ").
-- Answers the equipment's stored row.
DROP PROCEDURE IF EXISTS EquipmentMaster_Update_Service$$
CREATE PROCEDURE EquipmentMaster_Update_Service(hdnRecordKeyId VARCHAR(20), ActiveChannel VARCHAR(20),
    TempratureSetValue VARCHAR(20), TempratureLowerLimit VARCHAR(20), TempratureUpperLimit VARCHAR(20),
    TempratureLowerLowerLimit VARCHAR(20), TempratureUpperUpperLimit VARCHAR(20),
    HumiditySetValue VARCHAR(20), HumidityLowerLimit VARCHAR(20), HumidityUpperLimit VARCHAR(20),
    HumidityLowerLowerLimit VARCHAR(20), HumidityUpperUpperLimit VARCHAR(20))
BEGIN
  UPDATE EquipmentMaster m SET
    m.ActiveChannel = COALESCE(NULLIF(TRIM(ActiveChannel), ''), m.ActiveChannel),
    m.TempratureSetValue = COALESCE(NULLIF(REPLACE(TRIM(TempratureSetValue), ',', '.'), ''), m.TempratureSetValue),
    m.TempratureLowerLimit = COALESCE(NULLIF(REPLACE(TRIM(TempratureLowerLimit), ',', '.'), ''), m.TempratureLowerLimit),
    m.TempratureUpperLimit = COALESCE(NULLIF(REPLACE(TRIM(TempratureUpperLimit), ',', '.'), ''), m.TempratureUpperLimit),
    m.TempratureLowerLowerLimit = COALESCE(NULLIF(REPLACE(TRIM(TempratureLowerLowerLimit), ',', '.'), ''), m.TempratureLowerLowerLimit),
    m.TempratureUpperUpperLimit = COALESCE(NULLIF(REPLACE(TRIM(TempratureUpperUpperLimit), ',', '.'), ''), m.TempratureUpperUpperLimit),
    m.HumiditySetValue = COALESCE(NULLIF(REPLACE(TRIM(HumiditySetValue), ',', '.'), ''), m.HumiditySetValue),
    m.HumidityLowerLimit = COALESCE(NULLIF(REPLACE(TRIM(HumidityLowerLimit), ',', '.'), ''), m.HumidityLowerLimit),
    m.HumidityUpperLimit = COALESCE(NULLIF(REPLACE(TRIM(HumidityUpperLimit), ',', '.'), ''), m.HumidityUpperLimit),
    m.HumidityLowerLowerLimit = COALESCE(NULLIF(REPLACE(TRIM(HumidityLowerLowerLimit), ',', '.'), ''), m.HumidityLowerLowerLimit),
    m.HumidityUpperUpperLimit = COALESCE(NULLIF(REPLACE(TRIM(HumidityUpperUpperLimit), ',', '.'), ''), m.HumidityUpperUpperLimit)
  WHERE m.EquipmentMasterId = hdnRecordKeyId;
  SELECT m.EquipmentMasterId, m.EquipmentName, m.ActiveChannel, m.TempratureSetValue, m.TempratureLowerLimit,
         m.TempratureUpperLimit, m.TempratureLowerLowerLimit, m.TempratureUpperUpperLimit, m.HumiditySetValue,
         m.HumidityLowerLimit, m.HumidityUpperLimit, m.HumidityLowerLowerLimit, m.HumidityUpperUpperLimit
  FROM EquipmentMaster m WHERE m.EquipmentMasterId = hdnRecordKeyId;
END$$

-- Seed: one temperature/humidity chamber of company "1" at 127.0.0.1 (001 connects to it on its
-- Port setting, 15020), its controller as stubs/modbus_controller.json starts it: code 3 with one
-- channel pair (ActiveChannel 2), values in tenths, 25.0 C / 55.0 %RH.
BEGIN NOT ATOMIC
  INSERT IGNORE INTO EquipmentType (EquipmentType, EquipmentTypeName, EquipmentTypeGroup, EquipmentPLCCode)
  VALUES ('HC', 'HUMIDITY CHAMBER', 'HC', '31');

  INSERT IGNORE INTO EquipmentMaster (EquipmentMasterId, BranchId, EquipmentName, EquipmentId, EquipmentType,
      CompanyCode, ActiveChannel, TempratureSetValue, TempratureLowerLimit, TempratureUpperLimit,
      TempratureLowerLowerLimit, TempratureUpperUpperLimit, HumiditySetValue, HumidityLowerLimit,
      HumidityUpperLimit, HumidityLowerLowerLimit, HumidityUpperUpperLimit)
  VALUES (1, 1, 'HUMIDITY CHAMBER 1', '127.0.0.1', 'HC', '1', 2, 25.0, 23.0, 27.0, 22.0, 28.0,
      55.0, 50.0, 60.0, 45.0, 65.0);

  INSERT IGNORE INTO EquipmentMasterParameter (EquipmentMasterParameterId, EquipmentMasterId, ParameterOrder,
      ParameterName, ParameterType, ParameterUnit, ParameterAxis, ParameterColorCode, ParameterResolution)
  VALUES (1, 1, 1, 'TEMPERATURE', 'T', 'DEG C', 0, '#FF0000', 1),
         (2, 1, 2, 'HUMIDITY', 'H', '%RH', 1, '#0000FF', 1);

  -- IO points 1 to 18 of the groups other than DC, with the values 001 shows for an unreachable
  -- controller (clsPollEquipment.PollEquipment.vb).
  INSERT IGNORE INTO IOStatus (EquipmentTypeGroup, IOStatusId, IOName, IODefaultValue)
  VALUES ('HC', 1, 'IO STATUS 1', 'OFF'), ('HC', 2, 'IO STATUS 2', 'OFF'), ('HC', 3, 'IO STATUS 3', 'OFF'),
         ('HC', 4, 'IO STATUS 4', 'OFF'), ('HC', 5, 'IO STATUS 5', 'OFF'), ('HC', 6, 'IO STATUS 6', 'OFF'),
         ('HC', 7, 'WATER LEVEL 1', 'LOW'), ('HC', 8, 'WATER LEVEL 2', 'LOW'), ('HC', 9, 'DOOR STATUS', 'OPEN'),
         ('HC', 10, 'IO STATUS 10', 'OFF'), ('HC', 11, 'IO STATUS 11', 'OFF'), ('HC', 12, 'IO STATUS 12', 'OFF'),
         ('HC', 13, 'IO STATUS 13', 'OFF'), ('HC', 14, 'IO STATUS 14', 'OFF'), ('HC', 15, 'IO STATUS 15', 'OFF'),
         ('HC', 16, 'IO STATUS 16', 'OFF'), ('HC', 17, 'IO STATUS 17', 'OFF'), ('HC', 18, 'IO STATUS 18', 'OFF');

  -- Code 0 is the communication failure 001 raises itself (its description is the one the web
  -- service's GetCommFailiure looks for); the others are the controller's alarm-log codes.
  -- ParameterNo is the channel pair whose readings go with the alarm.
  IF NOT EXISTS (SELECT 1 FROM AlarmCodeLookUp l WHERE l.EquipmentType = 'HC') THEN
    INSERT INTO AlarmCodeLookUp (EquipmentType, AlarmCode, AlarmDescription, ParameterNo, AlarmType)
    VALUES ('HC', '0', 'COMMUINICATION FAILURE', '0', 'A'),
           ('HC', '1', 'TEMPERATURE HIGH', '1', 'A'),
           ('HC', '2', 'TEMPERATURE LOW', '1', 'A'),
           ('HC', '3', 'HUMIDITY HIGH', '1', 'A'),
           ('HC', '4', 'HUMIDITY LOW', '1', 'A'),
           ('HC', '5', 'DOOR OPEN', '0', 'E'),
           ('HC', '6', 'POWER FAILURE', '0', 'A');
  END IF;

  -- Its six running-hours components (001 WriteToXmlRunningHours: ComponentRunningHoursId 1 to 6).
  INSERT IGNORE INTO EquipmentComponentRunningHours (EquipmentMasterId, ComponentRunningHoursId, LastValue)
  VALUES (1, 1, 'OFF'), (1, 2, 'OFF'), (1, 3, 'OFF'), (1, 4, 'OFF'), (1, 5, 'OFF'), (1, 6, 'OFF');
END$$

DELIMITER ;
