-- ICDAS_3_0: the real-time pages (ICDAS_3_0/Real_Time: display, IO status, running hours) and the
-- equipment lists they share with the configuration pages. MariaDB's dialect (SQL Server stand-in);
-- safe to load more than once. Procedure parameters shadow same-named columns: columns are always
-- qualified. Tables of ICDAS_3_0_Service.sql and ICDAS_3_0_Logs.sql are only read here (they may
-- load after this file).
USE ICDAS_3_0;

-- The controller's program version (the display shows the low-low / high-high limits above 400).
ALTER TABLE EquipmentMaster ADD COLUMN IF NOT EXISTS Version INT NOT NULL DEFAULT 0;

-- Whether an IO point of a type group is an input (I), an output (O) or a reading (R); a point
-- not listed is an input.
CREATE TABLE IF NOT EXISTS IOStatusType (
  EquipmentTypeGroup VARCHAR(10) NOT NULL,
  IOStatusId INT NOT NULL,
  IOType CHAR(1) NOT NULL DEFAULT 'I',
  PRIMARY KEY (EquipmentTypeGroup, IOStatusId)
);
INSERT IGNORE INTO IOStatusType (EquipmentTypeGroup, IOStatusId, IOType) VALUES
  ('HC', 10, 'O'), ('HC', 11, 'O'), ('HC', 12, 'O'), ('HC', 13, 'O'), ('HC', 14, 'O'), ('HC', 15, 'O'),
  ('HC', 16, 'O'), ('HC', 17, 'O'), ('HC', 18, 'O');

-- The running-hours components (001 WriteToXmlRunningHours: ComponentRunningHoursId 1 to 6) by the
-- names whose reset requests RealTimeRunningHours queues.
CREATE TABLE IF NOT EXISTS ComponentRunningHours (
  ComponentRunningHoursId BIGINT PRIMARY KEY,
  ComponentName VARCHAR(100) NOT NULL
);
INSERT IGNORE INTO ComponentRunningHours (ComponentRunningHoursId, ComponentName) VALUES
  (1, 'COMPRESSOR 1'), (2, 'COMPRESSOR 2'), (3, 'DRY HEATER'), (4, 'HUMIDIFIER HEATER1'),
  (5, 'HUMIDIFIER HEATER2'), (6, 'CIRCULATION MOTOR');

DELIMITER $$

-- The equipment of a branch (and of the branches under it) for the pages' lists: id, name.
-- EquipmentStatus 0 active, 1 not active; 2 (the alarm-log page) or none: all.
DROP PROCEDURE IF EXISTS EquipmentMaster_Populate$$
CREATE PROCEDURE EquipmentMaster_Populate(EquipmentStatus BIGINT, BranchId BIGINT)
  SELECT e.EquipmentMasterId AS Equipmentmasterid, e.EquipmentName FROM EquipmentMaster e
  WHERE (IFNULL(EquipmentStatus, 2) = 2 OR e.EquipmentStatus = EquipmentStatus)
    AND (IFNULL(BranchId, 0) = 0 OR e.BranchId = BranchId
         OR e.BranchId IN (SELECT d.BranchId FROM App_Company d WHERE d.GroupId = BranchId)
         OR e.CompanyCode IN (SELECT g.CompanyCode FROM App_Company g WHERE g.BranchId = BranchId))
  ORDER BY e.EquipmentName$$

-- The equipment with everything the real-time and configuration pages read: one (RecordKeyId) or
-- all (0 / none), of a branch (0 / none: any), of a status (0 active, 1 not active, 2 / none: any).
DROP PROCEDURE IF EXISTS EquipmentMaster_List$$
CREATE PROCEDURE EquipmentMaster_List(RecordKeyId BIGINT, BranchId BIGINT, EquipmentStatus INT)
  SELECT m.*, t.EquipmentTypeGroup, t.EquipmentTypeName,
         IF(m.EquipmentStatus = 0, 'ACTIVE', 'NOT ACTIVE') AS EquipmentStatusName,
         NULL AS SoakTime, NULL AS ElaspsedSoakTime
  FROM EquipmentMaster m LEFT JOIN EquipmentType t ON t.EquipmentType = m.EquipmentType
  WHERE (IFNULL(RecordKeyId, 0) = 0 OR m.EquipmentMasterId = RecordKeyId)
    AND (IFNULL(BranchId, 0) = 0 OR m.BranchId = BranchId)
    AND (IFNULL(EquipmentStatus, 2) = 2 OR m.EquipmentStatus = EquipmentStatus)
  ORDER BY m.EquipmentMasterId$$

-- An equipment's channels (ParameterAxis 2 / none: both axes; ParameterName '' / none: all).
DROP PROCEDURE IF EXISTS EquipmentMasterParameter_ListData$$
CREATE PROCEDURE EquipmentMasterParameter_ListData(EquipmentMasterId BIGINT, ParameterName VARCHAR(100), ParameterAxis TINYINT)
  SELECT p.EquipmentMasterParameterId, p.EquipmentMasterId, p.ParameterOrder, p.ParameterName, p.ParameterType,
         p.ParameterUnit, p.ParameterAxis, p.ParameterColorCode, p.ParameterResolution
  FROM EquipmentMasterParameter p
  WHERE p.EquipmentMasterId = EquipmentMasterId
    AND (IFNULL(ParameterName, '') = '' OR p.ParameterName = ParameterName)
    AND (IFNULL(ParameterAxis, 2) = 2 OR p.ParameterAxis = ParameterAxis)
  ORDER BY p.ParameterOrder, p.EquipmentMasterParameterId$$

-- An equipment's IO points with their type (table 0), its channels (table 1) and its controller
-- version (table 2).
DROP PROCEDURE IF EXISTS Get_IOStatus_RealTime$$
CREATE PROCEDURE Get_IOStatus_RealTime(RecordId BIGINT)
BEGIN
  SELECT s.IOStatusId, s.IOName, s.IODefaultValue, IFNULL(y.IOType, 'I') AS IOType
  FROM EquipmentMaster m
  JOIN EquipmentType t ON t.EquipmentType = m.EquipmentType
  JOIN IOStatus s ON s.EquipmentTypeGroup = t.EquipmentTypeGroup
  LEFT JOIN IOStatusType y ON y.EquipmentTypeGroup = s.EquipmentTypeGroup AND y.IOStatusId = s.IOStatusId
  WHERE m.EquipmentMasterId = RecordId
  ORDER BY s.IOStatusId;
  SELECT p.EquipmentMasterParameterId, p.ParameterName, p.ParameterType, p.ParameterUnit, p.ParameterColorCode
  FROM EquipmentMasterParameter p WHERE p.EquipmentMasterId = RecordId
  ORDER BY p.ParameterOrder, p.EquipmentMasterParameterId;
  SELECT m.Version FROM EquipmentMaster m WHERE m.EquipmentMasterId = RecordId;
END$$

-- An equipment's running-hours components with their names, set and stored hours.
DROP PROCEDURE IF EXISTS Get_Equipment_RunningHours$$
CREATE PROCEDURE Get_Equipment_RunningHours(RecordKeyId BIGINT)
  SELECT m.EquipmentId, m.EquipmentName, r.EquipmentComponentRunningHoursId, r.EquipmentMasterId,
         r.ComponentRunningHoursId, IFNULL(c.ComponentName, '') AS Name, r.LastValue AS Value,
         r.SetRunHours, r.RunHours
  FROM EquipmentComponentRunningHours r
  JOIN EquipmentMaster m ON m.EquipmentMasterId = r.EquipmentMasterId
  LEFT JOIN ComponentRunningHours c ON c.ComponentRunningHoursId = r.ComponentRunningHoursId
  WHERE r.EquipmentMasterId = RecordKeyId
  ORDER BY r.ComponentRunningHoursId$$

DELIMITER ;
