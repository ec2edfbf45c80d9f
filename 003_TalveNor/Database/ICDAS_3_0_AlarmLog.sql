-- ICDAS_3_0: the alarm-log page (list, acknowledgement with password) and MKT analysis
-- (ICDAS_3_0/Data_Log_Analysis: AlarmLog, MKTAnalysis, MKTAnalysisPdfReport). MariaDB's dialect
-- (SQL Server stand-in); safe to load more than once. Procedure parameters shadow same-named
-- columns: columns are always qualified. Only its own table is made here: the tables of
-- ICDAS_3_0_Logs.sql and ICDAS_3_0_Service.sql are read when a procedure runs (they load after
-- this file). The page's password check is UserMaster_LoginValidation (ICDAS_3_0_Configuration.sql).
USE ICDAS_3_0;

-- Per period (MKTType D day, W week from Monday, M month) and sensor of an equipment: the highest,
-- lowest and mean reading between StartDate and EndDate (the period, cut to the range asked for).
-- UserName: who computed it last.
CREATE TABLE IF NOT EXISTS EquipmentMasterLogMKT (
  EquipmentMasterLogMKTId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  MKTType VARCHAR(5) NOT NULL,
  StartDate DATETIME NOT NULL,
  EndDate DATETIME NOT NULL,
  SensorNo INT NOT NULL,
  MaxReading DECIMAL(10,2), MinReading DECIMAL(10,2), MeanReading DECIMAL(12,4),
  UserName VARCHAR(50) NOT NULL DEFAULT '',
  KEY IX_EquipmentMasterLogMKT_Equipment (EquipmentMasterId, MKTType, StartDate)
);

DELIMITER $$

-- The alarms of an equipment in a range, newest first; AlarmType A or E, '0' or empty: all. The
-- id comes first (the page reads it from the grid's first cell).
DROP PROCEDURE IF EXISTS EquipmentMasterAlarmAuditTrail_List$$
CREATE PROCEDURE EquipmentMasterAlarmAuditTrail_List(RecordKeyId BIGINT, BranchId BIGINT, AlarmType VARCHAR(5),
    ReportFromDate DATETIME, ReportToDate DATETIME)
  SELECT a.EquipmentMasterAlarmAuditTrailId, DATE_FORMAT(a.AlarmLogDateTime, '%d-%m-%Y %H:%i') AS AlarmLogDateTime,
         a.AlarmEvent, a.AlarmType, IF(a.AcknowledgeStatus = 1, 'Yes', 'No') AS Acknowledged,
         IFNULL(a.AckUserId, '') AS AckUserId, IFNULL(DATE_FORMAT(a.AckDateTime, '%d-%m-%Y %H:%i'), '') AS AckDateTime,
         IFNULL(a.AckComments, '') AS AckComments
  FROM EquipmentMasterAlarmAuditTrail a
  WHERE a.EquipmentMasterId = RecordKeyId AND a.AlarmLogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(AlarmType, '') IN ('', '0') OR a.AlarmType = AlarmType)
  ORDER BY a.AlarmLogDateTime DESC, a.EquipmentMasterAlarmAuditTrailId DESC$$

-- Acknowledges an alarm: ReturnId 0 when done, else the alarm's id (already acknowledged).
DROP PROCEDURE IF EXISTS EquipmentMasterAlarmAuditTrail_Update$$
CREATE PROCEDURE EquipmentMasterAlarmAuditTrail_Update(EquipmentMasterAlarmAuditTrailId BIGINT, AckUserId VARCHAR(100),
    AckComments VARCHAR(255), OUT ReturnMessage VARCHAR(1000), OUT ReturnId BIGINT)
BEGIN
  UPDATE EquipmentMasterAlarmAuditTrail a
  SET a.AcknowledgeStatus = 1, a.AckUserId = AckUserId, a.AckComments = AckComments, a.AckDateTime = NOW()
  WHERE a.EquipmentMasterAlarmAuditTrailId = EquipmentMasterAlarmAuditTrailId AND a.AcknowledgeStatus = 0;
  IF ROW_COUNT() > 0 THEN
    SET ReturnId = 0, ReturnMessage = 'ALARM ACKNOWLEDGED SUCCESSFULLY';
  ELSE
    SET ReturnId = EquipmentMasterAlarmAuditTrailId, ReturnMessage = 'ALARM ALREADY ACKNOWLEDGED';
  END IF;
END$$

-- The channels MKT is worked out for, in order: the temperatures of a type with humidity (H in
-- its type: the page takes item n as sensor 2n+1), every channel of other types (sensor n+1).
DROP PROCEDURE IF EXISTS EquipmentMasterParameter_Populate$$
CREATE PROCEDURE EquipmentMasterParameter_Populate(BranchId BIGINT, EquipmentMasterId BIGINT)
  SELECT p.EquipmentMasterParameterId, CONCAT(p.ParameterName, ' (', p.ParameterUnit, ')') AS ParameterName,
         m.EquipmentType
  FROM EquipmentMasterParameter p JOIN EquipmentMaster m ON m.EquipmentMasterId = p.EquipmentMasterId
  WHERE p.EquipmentMasterId = EquipmentMasterId AND (m.EquipmentType NOT LIKE '%H%' OR p.ParameterType = 'T')
  ORDER BY p.ParameterOrder, p.EquipmentMasterParameterId$$

-- The periods (D, W, M) of a range to work out, each cut to the range: StartDate, EndDate.
DROP PROCEDURE IF EXISTS EquipmentMasterLogMKT_GetPending$$
CREATE PROCEDURE EquipmentMasterLogMKT_GetPending(EquipmentMasterId BIGINT, MKTType VARCHAR(5),
    FromDateTime DATETIME, ToDateTime DATETIME)
  SELECT GREATEST(p.PeriodStart, FromDateTime) AS StartDate,
         LEAST(CASE MKTType WHEN 'M' THEN p.PeriodStart + INTERVAL 1 MONTH WHEN 'W' THEN p.PeriodStart + INTERVAL 7 DAY
               ELSE p.PeriodStart + INTERVAL 1 DAY END - INTERVAL 1 SECOND, ToDateTime) AS EndDate
  FROM (SELECT CAST(CASE MKTType
                 WHEN 'M' THEN DATE(FromDateTime) - INTERVAL DAYOFMONTH(FromDateTime) - 1 DAY + INTERVAL s.seq MONTH
                 WHEN 'W' THEN DATE(FromDateTime) - INTERVAL WEEKDAY(FromDateTime) DAY + INTERVAL 7 * s.seq DAY
                 ELSE DATE(FromDateTime) + INTERVAL s.seq DAY END AS DATETIME) AS PeriodStart
        FROM seq_0_to_400 s) p
  WHERE p.PeriodStart <= ToDateTime
  ORDER BY p.PeriodStart$$

-- Takes out the MKT rows a user worked out before.
DROP PROCEDURE IF EXISTS EquipmentMasterLogMKT_Delete$$
CREATE PROCEDURE EquipmentMasterLogMKT_Delete(UserName VARCHAR(50))
  DELETE m FROM EquipmentMasterLogMKT m WHERE m.UserName = UserName$$

-- Works out one period: the rows it overlaps go, then per sensor with readings its highest, lowest
-- and mean reading.
DROP PROCEDURE IF EXISTS EquipmentMasterMKT_Manage$$
CREATE PROCEDURE EquipmentMasterMKT_Manage(FromDate DATETIME, ToDate DATETIME, EquipmentMasterId BIGINT,
    MKTType VARCHAR(5), UserName VARCHAR(50))
BEGIN
  DELETE m FROM EquipmentMasterLogMKT m
  WHERE m.EquipmentMasterId = EquipmentMasterId AND m.MKTType = MKTType AND m.StartDate <= ToDate AND m.EndDate >= FromDate;
  INSERT INTO EquipmentMasterLogMKT (EquipmentMasterId, MKTType, StartDate, EndDate, SensorNo, MaxReading, MinReading,
      MeanReading, UserName)
  SELECT EquipmentMasterId, MKTType, FromDate, ToDate, x.SensorNo, MAX(x.v), MIN(x.v), AVG(x.v), IFNULL(UserName, '')
  FROM (SELECT s.seq AS SensorNo,
               CAST(ELT(s.seq, l.SensorValue1, l.SensorValue2, l.SensorValue3, l.SensorValue4, l.SensorValue5,
                        l.SensorValue6, l.SensorValue7, l.SensorValue8, l.SensorValue9, l.SensorValue10, l.SensorValue11,
                        l.SensorValue12, l.SensorValue13, l.SensorValue14, l.SensorValue15, l.SensorValue16,
                        l.SensorValue17, l.SensorValue18, l.SensorValue19, l.SensorValue20) AS DECIMAL(10,2)) AS v
        FROM EquipmentMasterLog l JOIN seq_1_to_20 s
        WHERE l.EquipmentMasterId = EquipmentMasterId AND l.LogDateTime BETWEEN FromDate AND ToDate) x
  WHERE x.v IS NOT NULL
  GROUP BY x.SensorNo;
END$$

-- The MKT report: per period of the equipment (EquipmentName: its id) and type (ActionMode) in the
-- range, RecNo, LogDate, StartDate, EndDate, then MaxValue<n>, MinValue<n>, MeanValue<n> of the n-th
-- sensor of Parameter (',1,5,': sensors 1 and 5).
DROP PROCEDURE IF EXISTS EquipmentMasterLogMKT_rpt$$
CREATE PROCEDURE EquipmentMasterLogMKT_rpt(ReportFromDate DATETIME, ReportToDate DATETIME, EquipmentName VARCHAR(100),
    Parameter VARCHAR(1000), ParameterName VARCHAR(4000), ActionMode VARCHAR(3))
BEGIN
  DECLARE n INT DEFAULT LENGTH(Parameter) - LENGTH(REPLACE(Parameter, ',', '')) - 1;
  DECLARE i INT DEFAULT 0;
  DECLARE cols TEXT DEFAULT '';
  DROP TEMPORARY TABLE IF EXISTS tmpMKTParameter;
  CREATE TEMPORARY TABLE tmpMKTParameter (Position INT, SensorNo INT);
  WHILE i < n DO
    SET i = i + 1;
    INSERT INTO tmpMKTParameter VALUES (i, SUBSTRING_INDEX(SUBSTRING_INDEX(Parameter, ',', i + 1), ',', -1));
    SET cols = CONCAT(cols, ', MAX(IF(t.Position = ', i, ', m.MaxReading, NULL)) AS MaxValue', i,
                      ', MAX(IF(t.Position = ', i, ', m.MinReading, NULL)) AS MinValue', i,
                      ', MAX(IF(t.Position = ', i, ', m.MeanReading, NULL)) AS MeanValue', i);
  END WHILE;
  PREPARE stmt FROM CONCAT('SELECT ROW_NUMBER() OVER (ORDER BY m.StartDate) AS RecNo, CAST(DATE(m.StartDate) AS DATETIME) AS LogDate, ',
      'm.StartDate, m.EndDate', cols, ' FROM EquipmentMasterLogMKT m JOIN tmpMKTParameter t ON t.SensorNo = m.SensorNo ',
      'WHERE m.EquipmentMasterId = ? AND m.MKTType = ? AND m.StartDate >= ? AND m.EndDate <= ? ',
      'GROUP BY m.StartDate, m.EndDate ORDER BY m.StartDate');
  EXECUTE stmt USING EquipmentName, ActionMode, ReportFromDate, ReportToDate;
  DEALLOCATE PREPARE stmt;
  DROP TEMPORARY TABLE tmpMKTParameter;
END$$

DELIMITER ;
