-- ICDAS_3_0: the data-log pages (ICDAS_3_0/Data_Log_Analysis: DataLog.aspx for each book type, its
-- graph and the PDF reports it opens): the log of an equipment over a range, its review and approval
-- history (the password check before a review or an approval is UserMaster_LoginValidation, of
-- ICDAS_3_0_Configuration.sql). MariaDB's dialect (SQL Server stand-in); safe to load more than once.
-- Tables of ICDAS_3_0_Logs.sql and ICDAS_3_0_Service.sql are only read here (they may load after
-- this file).
-- Log rows: ReviewedApprovedStatus 0 logged, 1 reviewed, 2 approved.
USE ICDAS_3_0;

-- The comment given with a review or an approval.
ALTER TABLE EquipmentMasterLogReview ADD COLUMN IF NOT EXISTS Comments VARCHAR(255) NOT NULL DEFAULT '';

DELIMITER $$

-- The first and last log waiting for review (ReviewedApprovedStatus 0) or for approval (1):
-- MINLogDateTime, MAXLogDateTime; then the equipment's type and its channels' types (Type).
DROP PROCEDURE IF EXISTS EquipmentMasterLog_LogDateTime_Populate$$
CREATE PROCEDURE EquipmentMasterLog_LogDateTime_Populate(EquipmentMasterId BIGINT, ReviewedApprovedStatus TINYINT)
BEGIN
  SELECT MIN(l.LogDateTime) AS MINLogDateTime, MAX(l.LogDateTime) AS MAXLogDateTime FROM EquipmentMasterLog l
  WHERE l.EquipmentMasterId = EquipmentMasterId AND l.ReviewedApprovedStatus = IFNULL(ReviewedApprovedStatus, 0);
  SELECT m.EquipmentType, IFNULL((SELECT GROUP_CONCAT(p.ParameterType ORDER BY p.ParameterOrder SEPARATOR '')
         FROM EquipmentMasterParameter p WHERE p.EquipmentMasterId = m.EquipmentMasterId), '') AS `Type`
  FROM EquipmentMaster m WHERE m.EquipmentMasterId = EquipmentMasterId;
END$$

-- Reviews (ReviewedApproved R: logs 0 -> 1) or approves (A: 1 -> 2) an equipment's logs from FromDate
-- to ToDate and keeps the range, the user and the comment. ReturnId the history row, or 0 when no
-- log was waiting.
DROP PROCEDURE IF EXISTS EquipmentMasterLogReviewApprove_Manage$$
CREATE PROCEDURE EquipmentMasterLogReviewApprove_Manage(CompanyId BIGINT, Equipment BIGINT, LogType VARCHAR(3),
    ReviewedApproved VARCHAR(5), sssUserId VARCHAR(100), FromDate DATETIME, ToDate DATETIME, LoginComments VARCHAR(255),
    OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  UPDATE EquipmentMasterLog l SET l.ReviewedApprovedStatus = IF(ReviewedApproved = 'A', 2, 1)
  WHERE l.EquipmentMasterId = Equipment AND l.LogDateTime BETWEEN FromDate AND ToDate
    AND l.ReviewedApprovedStatus = IF(ReviewedApproved = 'A', 1, 0);
  IF ROW_COUNT() = 0 THEN
    SET ReturnId = 0, ReturnMessage = IF(ReviewedApproved = 'A', 'NO DATA LOG TO APPROVE', 'NO DATA LOG TO REVIEW');
  ELSE
    INSERT INTO EquipmentMasterLogReview (EquipmentMasterId, FromDateTime, ToDateTime, ReviewType, UserName, Comments)
    VALUES (Equipment, FromDate, ToDate, IF(ReviewedApproved = 'A', 'A', 'R'), IFNULL(sssUserId, ''), IFNULL(LoginComments, ''));
    SET ReturnId = LAST_INSERT_ID(),
        ReturnMessage = IF(ReviewedApproved = 'A', 'DATA LOG APPROVED SUCCESSFULLY', 'DATA LOG REVIEWED SUCCESSFULLY');
  END IF;
END$$

-- An equipment's (EquipmentName: its id) logs from ReportFromDate to ReportToDate, all of them
-- (ReviewApproveType 0), the reviewed (1) or the approved (2), one each Duration minutes (empty or
-- 0: every log). Four tables: the logs (the stored row, LogDateTime third, with the equipment's
-- type, channel count, controller version and set values); the reviews and approvals over the range
-- (ReviewedApproved R/A, user, range, when, comment, and for an approval who reviewed it and when);
-- the channels' series names (Temperature1, Humidity1, ...) and colours; CO2HidePanel 1 when the
-- equipment has the channels 19 and 20.
DROP PROCEDURE IF EXISTS EquipmentMasterLog_rpt$$
CREATE PROCEDURE EquipmentMasterLog_rpt(ReportFromDate DATETIME, ReportToDate DATETIME, EquipmentName VARCHAR(10),
    FilterParameter VARCHAR(100), Duration VARCHAR(10), ReviewApproveType INT, OrderBy TINYINT)
BEGIN
  DECLARE nEvery INT DEFAULT IF(IFNULL(Duration, '') REGEXP '^[0-9]+$', Duration, 0);
  SELECT l.*, m.EquipmentType AS `Equipment Type`,
         (SELECT COUNT(*) FROM EquipmentMasterParameter p WHERE p.EquipmentMasterId = m.EquipmentMasterId) AS ParameterNo,
         m.Version, l.SensorSetValue1 AS SetTemp, l.SensorSetValue2 AS SetRH
  FROM EquipmentMasterLog l JOIN EquipmentMaster m ON m.EquipmentMasterId = l.EquipmentMasterId
  WHERE l.EquipmentMasterId = EquipmentName AND l.LogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND l.ReviewedApprovedStatus >= IFNULL(ReviewApproveType, 0)
    AND (nEvery = 0 OR MOD(TIMESTAMPDIFF(MINUTE, ReportFromDate, l.LogDateTime), nEvery) = 0)
  ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(l.LogDateTime), UNIX_TIMESTAMP(l.LogDateTime));
  SELECT r.EquipmentMasterLogReviewId, r.EquipmentMasterId, m.EquipmentName, r.ReviewType AS ReviewedApproved,
         r.UserName, r.FromDateTime, r.ToDateTime, r.LogDateTime, r.Comments, v.UserName AS ReviewBy, v.LogDateTime AS ReviewOn
  FROM EquipmentMasterLogReview r
  JOIN EquipmentMaster m ON m.EquipmentMasterId = r.EquipmentMasterId
  LEFT JOIN EquipmentMasterLogReview v ON r.ReviewType = 'A' AND v.EquipmentMasterLogReviewId = (
      SELECT MAX(x.EquipmentMasterLogReviewId) FROM EquipmentMasterLogReview x WHERE x.EquipmentMasterId = r.EquipmentMasterId
      AND x.ReviewType = 'R' AND x.FromDateTime <= r.ToDateTime AND x.ToDateTime >= r.FromDateTime)
  WHERE r.EquipmentMasterId = EquipmentName AND r.FromDateTime <= ReportToDate AND r.ToDateTime >= ReportFromDate
  ORDER BY r.EquipmentMasterLogReviewId;
  SELECT p.EquipmentMasterParameterId, p.ParameterOrder,
         IF(m.EquipmentType LIKE '%DC%', CONCAT('Chamber', 2 - p.ParameterOrder % 2, ' Temperature', CEILING(p.ParameterOrder / 2)),
            CONCAT(IF(p.ParameterType = 'H', 'Humidity', 'Temperature'),
                   ROW_NUMBER() OVER (PARTITION BY p.ParameterType = 'H' ORDER BY p.ParameterOrder))) AS ParameterName,
         p.ParameterColorCode
  FROM EquipmentMasterParameter p JOIN EquipmentMaster m ON m.EquipmentMasterId = p.EquipmentMasterId
  WHERE p.EquipmentMasterId = EquipmentName ORDER BY p.ParameterOrder;
  SELECT IF(EXISTS (SELECT 1 FROM EquipmentMasterParameter p WHERE p.EquipmentMasterId = EquipmentName
                    AND p.ParameterOrder >= 19), 1, 0) AS CO2HidePanel;
END$$

DELIMITER ;
