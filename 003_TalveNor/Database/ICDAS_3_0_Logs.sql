-- ICDAS_3_0: equipment data logs, alarm logs and component running hours, and the three
-- procedures that store what the local service (001) sends, through the server service's queues
-- (002 clsMSMQ) or the site's web service (InsertDataLog, InsertAlarmLog, InsertRunningHours).
-- MariaDB's dialect (SQL Server stand-in); safe to load more than once.
USE ICDAS_3_0;

-- One row per logged reading (001 clsPollEquipment.UpdateDataLog.vb UpdateDataLog): 20 sensors, each with its
-- value, its four limits, its set value and its type (T temperature, H humidity).
CREATE TABLE IF NOT EXISTS EquipmentMasterLog (
  EquipmentMasterLogId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  LogDateTime DATETIME NOT NULL,
  ReviewedApprovedStatus TINYINT NOT NULL DEFAULT 0,
  SensorValue1 DECIMAL(10,2), SensorValue2 DECIMAL(10,2), SensorValue3 DECIMAL(10,2),
  SensorValue4 DECIMAL(10,2), SensorValue5 DECIMAL(10,2), SensorValue6 DECIMAL(10,2),
  SensorValue7 DECIMAL(10,2), SensorValue8 DECIMAL(10,2), SensorValue9 DECIMAL(10,2),
  SensorValue10 DECIMAL(10,2), SensorValue11 DECIMAL(10,2), SensorValue12 DECIMAL(10,2),
  SensorValue13 DECIMAL(10,2), SensorValue14 DECIMAL(10,2), SensorValue15 DECIMAL(10,2),
  SensorValue16 DECIMAL(10,2), SensorValue17 DECIMAL(10,2), SensorValue18 DECIMAL(10,2),
  SensorValue19 DECIMAL(10,2), SensorValue20 DECIMAL(10,2),
  SensorLowerLowerValue1 DECIMAL(10,2), SensorLowerLowerValue2 DECIMAL(10,2),
  SensorLowerLowerValue3 DECIMAL(10,2), SensorLowerLowerValue4 DECIMAL(10,2),
  SensorLowerLowerValue5 DECIMAL(10,2), SensorLowerLowerValue6 DECIMAL(10,2),
  SensorLowerLowerValue7 DECIMAL(10,2), SensorLowerLowerValue8 DECIMAL(10,2),
  SensorLowerLowerValue9 DECIMAL(10,2), SensorLowerLowerValue10 DECIMAL(10,2),
  SensorLowerLowerValue11 DECIMAL(10,2), SensorLowerLowerValue12 DECIMAL(10,2),
  SensorLowerLowerValue13 DECIMAL(10,2), SensorLowerLowerValue14 DECIMAL(10,2),
  SensorLowerLowerValue15 DECIMAL(10,2), SensorLowerLowerValue16 DECIMAL(10,2),
  SensorLowerLowerValue17 DECIMAL(10,2), SensorLowerLowerValue18 DECIMAL(10,2),
  SensorLowerLowerValue19 DECIMAL(10,2), SensorLowerLowerValue20 DECIMAL(10,2),
  SensorLowerValue1 DECIMAL(10,2), SensorLowerValue2 DECIMAL(10,2), SensorLowerValue3 DECIMAL(10,2),
  SensorLowerValue4 DECIMAL(10,2), SensorLowerValue5 DECIMAL(10,2), SensorLowerValue6 DECIMAL(10,2),
  SensorLowerValue7 DECIMAL(10,2), SensorLowerValue8 DECIMAL(10,2), SensorLowerValue9 DECIMAL(10,2),
  SensorLowerValue10 DECIMAL(10,2), SensorLowerValue11 DECIMAL(10,2), SensorLowerValue12 DECIMAL(10,2),
  SensorLowerValue13 DECIMAL(10,2), SensorLowerValue14 DECIMAL(10,2), SensorLowerValue15 DECIMAL(10,2),
  SensorLowerValue16 DECIMAL(10,2), SensorLowerValue17 DECIMAL(10,2), SensorLowerValue18 DECIMAL(10,2),
  SensorLowerValue19 DECIMAL(10,2), SensorLowerValue20 DECIMAL(10,2),
  SensorUpperValue1 DECIMAL(10,2), SensorUpperValue2 DECIMAL(10,2), SensorUpperValue3 DECIMAL(10,2),
  SensorUpperValue4 DECIMAL(10,2), SensorUpperValue5 DECIMAL(10,2), SensorUpperValue6 DECIMAL(10,2),
  SensorUpperValue7 DECIMAL(10,2), SensorUpperValue8 DECIMAL(10,2), SensorUpperValue9 DECIMAL(10,2),
  SensorUpperValue10 DECIMAL(10,2), SensorUpperValue11 DECIMAL(10,2), SensorUpperValue12 DECIMAL(10,2),
  SensorUpperValue13 DECIMAL(10,2), SensorUpperValue14 DECIMAL(10,2), SensorUpperValue15 DECIMAL(10,2),
  SensorUpperValue16 DECIMAL(10,2), SensorUpperValue17 DECIMAL(10,2), SensorUpperValue18 DECIMAL(10,2),
  SensorUpperValue19 DECIMAL(10,2), SensorUpperValue20 DECIMAL(10,2),
  SensorUpperUpperValue1 DECIMAL(10,2), SensorUpperUpperValue2 DECIMAL(10,2),
  SensorUpperUpperValue3 DECIMAL(10,2), SensorUpperUpperValue4 DECIMAL(10,2),
  SensorUpperUpperValue5 DECIMAL(10,2), SensorUpperUpperValue6 DECIMAL(10,2),
  SensorUpperUpperValue7 DECIMAL(10,2), SensorUpperUpperValue8 DECIMAL(10,2),
  SensorUpperUpperValue9 DECIMAL(10,2), SensorUpperUpperValue10 DECIMAL(10,2),
  SensorUpperUpperValue11 DECIMAL(10,2), SensorUpperUpperValue12 DECIMAL(10,2),
  SensorUpperUpperValue13 DECIMAL(10,2), SensorUpperUpperValue14 DECIMAL(10,2),
  SensorUpperUpperValue15 DECIMAL(10,2), SensorUpperUpperValue16 DECIMAL(10,2),
  SensorUpperUpperValue17 DECIMAL(10,2), SensorUpperUpperValue18 DECIMAL(10,2),
  SensorUpperUpperValue19 DECIMAL(10,2), SensorUpperUpperValue20 DECIMAL(10,2),
  SensorSetValue1 DECIMAL(10,2), SensorSetValue2 DECIMAL(10,2), SensorSetValue3 DECIMAL(10,2),
  SensorSetValue4 DECIMAL(10,2), SensorSetValue5 DECIMAL(10,2), SensorSetValue6 DECIMAL(10,2),
  SensorSetValue7 DECIMAL(10,2), SensorSetValue8 DECIMAL(10,2), SensorSetValue9 DECIMAL(10,2),
  SensorSetValue10 DECIMAL(10,2), SensorSetValue11 DECIMAL(10,2), SensorSetValue12 DECIMAL(10,2),
  SensorSetValue13 DECIMAL(10,2), SensorSetValue14 DECIMAL(10,2), SensorSetValue15 DECIMAL(10,2),
  SensorSetValue16 DECIMAL(10,2), SensorSetValue17 DECIMAL(10,2), SensorSetValue18 DECIMAL(10,2),
  SensorSetValue19 DECIMAL(10,2), SensorSetValue20 DECIMAL(10,2),
  SensorType1 VARCHAR(5) NOT NULL DEFAULT '', SensorType2 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType3 VARCHAR(5) NOT NULL DEFAULT '', SensorType4 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType5 VARCHAR(5) NOT NULL DEFAULT '', SensorType6 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType7 VARCHAR(5) NOT NULL DEFAULT '', SensorType8 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType9 VARCHAR(5) NOT NULL DEFAULT '', SensorType10 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType11 VARCHAR(5) NOT NULL DEFAULT '', SensorType12 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType13 VARCHAR(5) NOT NULL DEFAULT '', SensorType14 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType15 VARCHAR(5) NOT NULL DEFAULT '', SensorType16 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType17 VARCHAR(5) NOT NULL DEFAULT '', SensorType18 VARCHAR(5) NOT NULL DEFAULT '',
  SensorType19 VARCHAR(5) NOT NULL DEFAULT '', SensorType20 VARCHAR(5) NOT NULL DEFAULT '',
  KEY IX_EquipmentMasterLog_Equipment (EquipmentMasterId, LogDateTime)
);

-- One row per alarm or event (001 clsPollEquipment.UpdateAlarmLog.vb UpdateAlarmLog, the communication
-- failure alarm in clsPollEquipment.PollEquipment.vb, door access in clsPollEquipment.Logs.vb). EmailStatus and
-- SMSStatus stay 0 until EmailLog_Manage / SMSLog_Manage have handled the row.
CREATE TABLE IF NOT EXISTS EquipmentMasterAlarmAuditTrail (
  EquipmentMasterAlarmAuditTrailId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  EquipmentName VARCHAR(50) NOT NULL DEFAULT '',
  AlarmLogDateTime DATETIME NOT NULL,
  AlarmCode VARCHAR(20) NOT NULL DEFAULT '',
  AlarmEvent VARCHAR(500) NOT NULL DEFAULT '',
  ParameterNo VARCHAR(20) NOT NULL DEFAULT '',
  AlarmType VARCHAR(5) NOT NULL DEFAULT '',
  TSV VARCHAR(50) NOT NULL DEFAULT '',
  TPV VARCHAR(50) NOT NULL DEFAULT '',
  HSV VARCHAR(50) NOT NULL DEFAULT '',
  HPV VARCHAR(50) NOT NULL DEFAULT '',
  AcknowledgeStatus TINYINT NOT NULL DEFAULT 0,
  AckUserId VARCHAR(100) NULL,
  AckComments VARCHAR(255) NULL,
  AckDateTime DATETIME NULL,
  EmailStatus TINYINT NOT NULL DEFAULT 0,
  SMSStatus TINYINT NOT NULL DEFAULT 0,
  KEY IX_EquipmentMasterAlarmLog_Equipment (EquipmentMasterId, AlarmLogDateTime),
  KEY IX_EquipmentMasterAlarmLog_EmailStatus (EmailStatus),
  KEY IX_EquipmentMasterAlarmLog_SMSStatus (SMSStatus)
);

-- One row per equipment component (001 modProjectRelatedFunction.vb WriteToXmlRunningHours:
-- ComponentRunningHoursId 1 to 6), updated in place. SetRunHours is set from the site.
CREATE TABLE IF NOT EXISTS EquipmentComponentRunningHours (
  EquipmentComponentRunningHoursId BIGINT AUTO_INCREMENT PRIMARY KEY,
  EquipmentMasterId BIGINT NOT NULL,
  ComponentRunningHoursId BIGINT NOT NULL,
  LastValue VARCHAR(50) NOT NULL DEFAULT '',
  RunHours BIGINT NOT NULL DEFAULT 0,
  SetRunHours BIGINT NOT NULL DEFAULT 0,
  LastUpdateDateTime DATETIME NULL,
  UNIQUE KEY UX_EquipmentComponentRunningHours (EquipmentMasterId, ComponentRunningHoursId)
);

DELIMITER $$

-- Stores a data-log file: <DataLog><DataLog>...</DataLog>...</DataLog>, one inner DataLog per
-- reading, LogDateTime as yyyy/MM/dd HH:mm, values as sent (not encrypted); a missing reading is an
-- empty element and is stored as NULL. EquipmentMasterId is the caller's id (the queue label's first
-- part), or the row's own when the caller's is not a number. A reading already stored for the
-- equipment and time is skipped, so a file sent again adds nothing. ReturnId = rows stored.
-- The rows are cut out of the document one by one (searching a byte copy, b, which is fast on a
-- long text) and each is parsed on its own: ExtractValue parses the whole text it is given, and a
-- quarter of a day holds hundreds of readings of 140 values each.
DROP PROCEDURE IF EXISTS EquipmentMasterLogManage_Service$$
CREATE PROCEDURE EquipmentMasterLogManage_Service(EquipmentMasterId VARCHAR(10), xml LONGTEXT, OUT ReturnId BIGINT)
BEGIN
  DECLARE nRows INT DEFAULT 0;
  DECLARE i INT DEFAULT 0;
  DECLARE pos INT DEFAULT 0;
  DECLARE endPos INT DEFAULT 0;
  DECLARE b LONGBLOB;
  DECLARE r LONGTEXT;
  DECLARE v VARCHAR(100);
  DECLARE eqId BIGINT;
  DECLARE logAt DATETIME;

  SET ReturnId = 0;
  SET nRows = IFNULL(ExtractValue(xml, 'count(/*/DataLog)'), 0);
  -- The first row starts at the first <DataLog> after the root's own (the root has the same name).
  SET b = CAST(xml AS BINARY);
  SET pos = LOCATE('<DataLog>', b);
  IF ExtractValue(xml, 'count(/DataLog)') > 0 THEN
    SET pos = LOCATE('<DataLog>', b, pos + 1);
  END IF;

  WHILE i < nRows AND pos > 0 DO
    SET i = i + 1;
    SET endPos = LOCATE('</DataLog>', b, pos);
    IF endPos = 0 THEN
      SET pos = 0;
    ELSE
      SET r = CONVERT(SUBSTRING(b, pos, endPos + 10 - pos) USING utf8mb4);
      SET pos = LOCATE('<DataLog>', b, endPos);

      SET v = TRIM(ExtractValue(r, '/DataLog/EquipmentMasterId'));
      SET eqId = IF(TRIM(EquipmentMasterId) REGEXP '^[0-9]+$', TRIM(EquipmentMasterId),
                    IF(v REGEXP '^[0-9]+$', v, NULL));
      SET v = TRIM(ExtractValue(r, '/DataLog/LogDateTime'));
      SET logAt = COALESCE(STR_TO_DATE(v, '%Y/%m/%d %H:%i:%s'), STR_TO_DATE(v, '%Y-%m-%d %H:%i:%s'));

      IF eqId IS NOT NULL AND logAt IS NOT NULL AND NOT EXISTS (
          SELECT 1 FROM EquipmentMasterLog l WHERE l.EquipmentMasterId = eqId AND l.LogDateTime = logAt) THEN
        INSERT INTO EquipmentMasterLog (EquipmentMasterId, LogDateTime, ReviewedApprovedStatus,
          SensorValue1, SensorValue2, SensorValue3, SensorValue4, SensorValue5, SensorValue6, SensorValue7,
          SensorValue8, SensorValue9, SensorValue10, SensorValue11, SensorValue12, SensorValue13, SensorValue14,
          SensorValue15, SensorValue16, SensorValue17, SensorValue18, SensorValue19, SensorValue20,
          SensorLowerLowerValue1, SensorLowerLowerValue2, SensorLowerLowerValue3, SensorLowerLowerValue4,
          SensorLowerLowerValue5, SensorLowerLowerValue6, SensorLowerLowerValue7, SensorLowerLowerValue8,
          SensorLowerLowerValue9, SensorLowerLowerValue10, SensorLowerLowerValue11, SensorLowerLowerValue12,
          SensorLowerLowerValue13, SensorLowerLowerValue14, SensorLowerLowerValue15, SensorLowerLowerValue16,
          SensorLowerLowerValue17, SensorLowerLowerValue18, SensorLowerLowerValue19, SensorLowerLowerValue20,
          SensorLowerValue1, SensorLowerValue2, SensorLowerValue3, SensorLowerValue4, SensorLowerValue5,
          SensorLowerValue6, SensorLowerValue7, SensorLowerValue8, SensorLowerValue9, SensorLowerValue10,
          SensorLowerValue11, SensorLowerValue12, SensorLowerValue13, SensorLowerValue14, SensorLowerValue15,
          SensorLowerValue16, SensorLowerValue17, SensorLowerValue18, SensorLowerValue19, SensorLowerValue20,
          SensorUpperValue1, SensorUpperValue2, SensorUpperValue3, SensorUpperValue4, SensorUpperValue5,
          SensorUpperValue6, SensorUpperValue7, SensorUpperValue8, SensorUpperValue9, SensorUpperValue10,
          SensorUpperValue11, SensorUpperValue12, SensorUpperValue13, SensorUpperValue14, SensorUpperValue15,
          SensorUpperValue16, SensorUpperValue17, SensorUpperValue18, SensorUpperValue19, SensorUpperValue20,
          SensorUpperUpperValue1, SensorUpperUpperValue2, SensorUpperUpperValue3, SensorUpperUpperValue4,
          SensorUpperUpperValue5, SensorUpperUpperValue6, SensorUpperUpperValue7, SensorUpperUpperValue8,
          SensorUpperUpperValue9, SensorUpperUpperValue10, SensorUpperUpperValue11, SensorUpperUpperValue12,
          SensorUpperUpperValue13, SensorUpperUpperValue14, SensorUpperUpperValue15, SensorUpperUpperValue16,
          SensorUpperUpperValue17, SensorUpperUpperValue18, SensorUpperUpperValue19, SensorUpperUpperValue20,
          SensorSetValue1, SensorSetValue2, SensorSetValue3, SensorSetValue4, SensorSetValue5, SensorSetValue6,
          SensorSetValue7, SensorSetValue8, SensorSetValue9, SensorSetValue10, SensorSetValue11, SensorSetValue12,
          SensorSetValue13, SensorSetValue14, SensorSetValue15, SensorSetValue16, SensorSetValue17,
          SensorSetValue18, SensorSetValue19, SensorSetValue20,
          SensorType1, SensorType2, SensorType3, SensorType4, SensorType5, SensorType6, SensorType7, SensorType8,
          SensorType9, SensorType10, SensorType11, SensorType12, SensorType13, SensorType14, SensorType15,
          SensorType16, SensorType17, SensorType18, SensorType19, SensorType20)
        VALUES (eqId, logAt, IF(TRIM(ExtractValue(r, '/DataLog/ReviewedApprovedStatus')) REGEXP '^[0-9]+$',
                                TRIM(ExtractValue(r, '/DataLog/ReviewedApprovedStatus')), 0),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue1')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue2')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue3')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue4')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue5')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue6')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue7')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue8')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue9')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue10')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue11')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue12')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue13')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue14')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue15')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue16')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue17')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue18')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue19')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorValue20')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue1')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue2')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue3')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue4')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue5')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue6')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue7')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue8')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue9')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue10')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue11')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue12')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue13')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue14')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue15')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue16')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue17')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue18')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue19')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerLowerValue20')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue1')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue2')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue3')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue4')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue5')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue6')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue7')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue8')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue9')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue10')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue11')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue12')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue13')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue14')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue15')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue16')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue17')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue18')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue19')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorLowerValue20')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue1')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue2')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue3')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue4')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue5')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue6')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue7')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue8')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue9')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue10')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue11')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue12')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue13')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue14')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue15')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue16')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue17')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue18')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue19')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperValue20')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue1')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue2')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue3')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue4')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue5')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue6')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue7')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue8')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue9')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue10')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue11')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue12')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue13')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue14')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue15')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue16')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue17')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue18')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue19')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorUpperUpperValue20')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue1')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue2')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue3')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue4')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue5')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue6')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue7')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue8')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue9')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue10')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue11')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue12')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue13')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue14')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue15')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue16')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue17')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue18')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue19')), ',', '.'), ''),
          NULLIF(REPLACE(TRIM(ExtractValue(r, '/DataLog/SensorSetValue20')), ',', '.'), ''),
          TRIM(ExtractValue(r, '/DataLog/SensorType1')),
          TRIM(ExtractValue(r, '/DataLog/SensorType2')),
          TRIM(ExtractValue(r, '/DataLog/SensorType3')),
          TRIM(ExtractValue(r, '/DataLog/SensorType4')),
          TRIM(ExtractValue(r, '/DataLog/SensorType5')),
          TRIM(ExtractValue(r, '/DataLog/SensorType6')),
          TRIM(ExtractValue(r, '/DataLog/SensorType7')),
          TRIM(ExtractValue(r, '/DataLog/SensorType8')),
          TRIM(ExtractValue(r, '/DataLog/SensorType9')),
          TRIM(ExtractValue(r, '/DataLog/SensorType10')),
          TRIM(ExtractValue(r, '/DataLog/SensorType11')),
          TRIM(ExtractValue(r, '/DataLog/SensorType12')),
          TRIM(ExtractValue(r, '/DataLog/SensorType13')),
          TRIM(ExtractValue(r, '/DataLog/SensorType14')),
          TRIM(ExtractValue(r, '/DataLog/SensorType15')),
          TRIM(ExtractValue(r, '/DataLog/SensorType16')),
          TRIM(ExtractValue(r, '/DataLog/SensorType17')),
          TRIM(ExtractValue(r, '/DataLog/SensorType18')),
          TRIM(ExtractValue(r, '/DataLog/SensorType19')),
          TRIM(ExtractValue(r, '/DataLog/SensorType20')));
        SET ReturnId = ReturnId + 1;
      END IF;
    END IF;
  END WHILE;
END$$

-- Stores an alarm-log file or string: <AlarmLog><AlarmLog>...</AlarmLog>...</AlarmLog>, one inner
-- AlarmLog per alarm with EquipmentMasterId, EquipmentName, AlarmLogDateTime (yyyy-MM-dd HH:mm from
-- the controller and for communication failure, yyyy/MM/dd HH:mm:ss for door access), AlarmEvent,
-- AlarmCode, ParameterNo, AlarmType, TSV, TPV, HSV, HPV, all plain text. The file holds the last 15
-- days and is sent again and again, so an alarm already stored (same equipment, time, code and
-- event; several alarms can share a minute) is skipped. New rows wait for acknowledgement, e-mail
-- and SMS (status 0). ReturnId = rows stored.
DROP PROCEDURE IF EXISTS EquipmentMasterAlarmLogManage_Service$$
CREATE PROCEDURE EquipmentMasterAlarmLogManage_Service(EquipmentMasterId VARCHAR(10), xml LONGTEXT,
    OUT ReturnId BIGINT)
BEGIN
  DECLARE nRows INT DEFAULT 0;
  DECLARE i INT DEFAULT 0;
  DECLARE pos INT DEFAULT 0;
  DECLARE endPos INT DEFAULT 0;
  DECLARE b LONGBLOB;
  DECLARE r LONGTEXT;
  DECLARE v VARCHAR(100);
  DECLARE eqId BIGINT;
  DECLARE logAt DATETIME;
  DECLARE code VARCHAR(20);
  DECLARE eventText VARCHAR(500);

  SET ReturnId = 0;
  SET nRows = IFNULL(ExtractValue(xml, 'count(/*/AlarmLog)'), 0);
  SET b = CAST(xml AS BINARY);
  SET pos = LOCATE('<AlarmLog>', b);
  IF ExtractValue(xml, 'count(/AlarmLog)') > 0 THEN
    SET pos = LOCATE('<AlarmLog>', b, pos + 1);
  END IF;

  WHILE i < nRows AND pos > 0 DO
    SET i = i + 1;
    SET endPos = LOCATE('</AlarmLog>', b, pos);
    IF endPos = 0 THEN
      SET pos = 0;
    ELSE
      SET r = CONVERT(SUBSTRING(b, pos, endPos + 11 - pos) USING utf8mb4);
      SET pos = LOCATE('<AlarmLog>', b, endPos);

      SET v = TRIM(ExtractValue(r, '/AlarmLog/EquipmentMasterId'));
      SET eqId = IF(TRIM(EquipmentMasterId) REGEXP '^[0-9]+$', TRIM(EquipmentMasterId),
                    IF(v REGEXP '^[0-9]+$', v, NULL));
      SET v = TRIM(ExtractValue(r, '/AlarmLog/AlarmLogDateTime'));
      SET logAt = COALESCE(STR_TO_DATE(v, '%Y-%m-%d %H:%i:%s'), STR_TO_DATE(v, '%Y/%m/%d %H:%i:%s'));
      SET code = TRIM(ExtractValue(r, '/AlarmLog/AlarmCode'));
      -- ExtractValue leaves entities (&amp; and the like) as written: they are decoded here.
      SET eventText = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(TRIM(ExtractValue(r, '/AlarmLog/AlarmEvent')),
                        '&lt;', '<'), '&gt;', '>'), '&quot;', '"'), '&apos;', ''''), '&amp;', '&');

      IF eqId IS NOT NULL AND logAt IS NOT NULL AND NOT EXISTS (
          SELECT 1 FROM EquipmentMasterAlarmAuditTrail a
          WHERE a.EquipmentMasterId = eqId AND a.AlarmLogDateTime = logAt
            AND a.AlarmCode = code AND a.AlarmEvent = eventText) THEN
        INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, EquipmentName, AlarmLogDateTime, AlarmCode,
            AlarmEvent, ParameterNo, AlarmType, TSV, TPV, HSV, HPV)
        VALUES (eqId,
            REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(TRIM(ExtractValue(r, '/AlarmLog/EquipmentName')),
              '&lt;', '<'), '&gt;', '>'), '&quot;', '"'), '&apos;', ''''), '&amp;', '&'),
            logAt, code, eventText,
            TRIM(ExtractValue(r, '/AlarmLog/ParameterNo')),
            TRIM(ExtractValue(r, '/AlarmLog/AlarmType')),
            TRIM(ExtractValue(r, '/AlarmLog/TSV')),
            TRIM(ExtractValue(r, '/AlarmLog/TPV')),
            TRIM(ExtractValue(r, '/AlarmLog/HSV')),
            TRIM(ExtractValue(r, '/AlarmLog/HPV')));
        SET ReturnId = ReturnId + 1;
      END IF;
    END IF;
  END WHILE;
END$$

-- Stores a running-hours file as the server service passes it (values decrypted, OldValue removed):
-- <RunningHours><Equipment><EquipmentMasterId/><ComponentRunningHoursId/><LastValue/>
-- <RunHours/></Equipment>...</RunningHours>, six Equipment rows. Each row updates its component's
-- row, or adds it. A row without both ids, or whose RunHours is not a whole number (a value still
-- encrypted), is skipped.
DROP PROCEDURE IF EXISTS EquipmentMasterRunningHours_Service$$
CREATE PROCEDURE EquipmentMasterRunningHours_Service(xml LONGTEXT)
BEGIN
  DECLARE nRows INT DEFAULT 0;
  DECLARE i INT DEFAULT 0;
  DECLARE p VARCHAR(40);
  DECLARE eqId VARCHAR(100);
  DECLARE componentId VARCHAR(100);
  DECLARE lastValue VARCHAR(100);
  DECLARE hours VARCHAR(100);

  SET nRows = IFNULL(ExtractValue(xml, 'count(/*/Equipment)'), 0);
  WHILE i < nRows DO
    SET i = i + 1;
    SET p = CONCAT('/*/Equipment[', i, ']/');
    SET eqId = TRIM(ExtractValue(xml, CONCAT(p, 'EquipmentMasterId')));
    SET componentId = TRIM(ExtractValue(xml, CONCAT(p, 'ComponentRunningHoursId')));
    SET lastValue = TRIM(ExtractValue(xml, CONCAT(p, 'LastValue')));
    SET hours = TRIM(ExtractValue(xml, CONCAT(p, 'RunHours')));
    IF eqId REGEXP '^[0-9]+$' AND componentId REGEXP '^[0-9]+$' AND hours REGEXP '^-?[0-9]+$' THEN
      INSERT INTO EquipmentComponentRunningHours (EquipmentMasterId, ComponentRunningHoursId, LastValue, RunHours,
          LastUpdateDateTime)
      VALUES (eqId, componentId, lastValue, hours, NOW())
      ON DUPLICATE KEY UPDATE LastValue = VALUES(LastValue), RunHours = VALUES(RunHours),
          LastUpdateDateTime = VALUES(LastUpdateDateTime);
    END IF;
  END WHILE;
END$$

DELIMITER ;
