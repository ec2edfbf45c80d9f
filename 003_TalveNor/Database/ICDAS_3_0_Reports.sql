-- ICDAS_3_0: the audit reports: the report builder's lists and the procedures of the PDF
-- reports it opens. MariaDB's dialect (SQL Server stand-in); safe to load more than once; loaded
-- after ICDAS_3_0.sql, ICDAS_3_0_Logs.sql and ICDAS_3_0_Site.sql.
-- Lists of ids and names arrive comma separated; an empty or NULL filter means all. OrderBy 1 is
-- newest first. Columns are read by position (Sr No, date, time, ...): keep their order.
USE ICDAS_3_0;

-- The builder opens the e-mail audit trail by this name.
INSERT IGNORE INTO App_ProjectRoute (RouteName, RouteUrl, PhysicalFile, RouteDefaults) VALUES
  ('EmailAuditTrailPdfReport', 'EmailAuditTrailPdfReport', '~/ICDAS_3_0/EmailAuditTrailPdfReport.aspx', '');

DELIMITER $$

-- The equipment of a list of branches: id, name.
DROP PROCEDURE IF EXISTS EquipmentMaster_Department_Populate$$
CREATE PROCEDURE EquipmentMaster_Department_Populate(BranchId VARCHAR(100))
  SELECT m.EquipmentMasterId, m.EquipmentName FROM EquipmentMaster m
  WHERE IFNULL(BranchId, '') = '' OR FIND_IN_SET(m.BranchId, REPLACE(BranchId, ' ', '')) > 0
  ORDER BY m.EquipmentName$$

-- The users of a list of branches for the builder's user list: encrypted login name, name.
DROP PROCEDURE IF EXISTS App_Users_Department_Populate$$
CREATE PROCEDURE App_Users_Department_Populate(CompanyId VARCHAR(100))
  SELECT u.UserId, u.LoginName, u.UserName FROM App_UserMaster u
  WHERE IFNULL(CompanyId, '') = '' OR FIND_IN_SET(u.CompanyId, REPLACE(CompanyId, ' ', '')) > 0
  ORDER BY u.UserName$$

-- The filter lists: value and text are the audit trail's own entries (the reports filter on the text).
DROP PROCEDURE IF EXISTS App_AuditTrail_Lookup_Populate$$
CREATE PROCEDURE App_AuditTrail_Lookup_Populate()
  SELECT DISTINCT a.AuditTrail AS AuditTrailCode, a.AuditTrail FROM App_UserAuditTrail a ORDER BY a.AuditTrail$$

DROP PROCEDURE IF EXISTS EquipmentMasterAuditTrail_LookUp_Populate$$
CREATE PROCEDURE EquipmentMasterAuditTrail_LookUp_Populate()
  SELECT DISTINCT a.Parameter AS ParameterCode, a.Parameter FROM EquipmentMasterAuditTrail a ORDER BY a.Parameter$$

DROP PROCEDURE IF EXISTS AlarmAuditTrail_LookUp_Populate$$
CREATE PROCEDURE AlarmAuditTrail_LookUp_Populate()
  SELECT DISTINCT a.AlarmEvent AS AlarmEventCode, a.AlarmEvent FROM EquipmentMasterAlarmAuditTrail a ORDER BY a.AlarmEvent$$

-- User audit trail: Sr No, Date, Time, Login Name (grouped on), Audit Trail.
DROP PROCEDURE IF EXISTS App_Users_AuditTrail_Rpt$$
CREATE PROCEDURE App_Users_AuditTrail_Rpt(CompanyId VARCHAR(100), ReportFromDate DATETIME, ReportToDate DATETIME,
    UserList VARCHAR(4000), FilterParameter VARCHAR(4000), OrderBy TINYINT)
  SELECT ROW_NUMBER() OVER (ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(a.LogDateTime), UNIX_TIMESTAMP(a.LogDateTime)), a.UserAuditTrailId) AS `Sr No`,
         DATE_FORMAT(a.LogDateTime, '%d-%m-%Y') AS `Date`, DATE_FORMAT(a.LogDateTime, '%H:%i:%s') AS `Time`,
         a.UserName AS `Login Name`, a.AuditTrail AS `Audit Trail`
  FROM App_UserAuditTrail a
  WHERE a.LogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(CompanyId, '') = '' OR FIND_IN_SET(a.CompanyId, REPLACE(CompanyId, ' ', '')) > 0)
    AND (IFNULL(UserList, '') = '' OR FIND_IN_SET(a.UserName, UserList) > 0)
    AND (IFNULL(FilterParameter, '') = '' OR FIND_IN_SET(a.AuditTrail, FilterParameter) > 0)
  ORDER BY `Sr No`$$

-- Equipment audit trail: Sr No, Date, Time, Equipment Name, Login Name, Parameter, Old Value, New Value, Comments.
DROP PROCEDURE IF EXISTS EquipmentMasterAuditTrail_Rpt$$
CREATE PROCEDURE EquipmentMasterAuditTrail_Rpt(CompanyId VARCHAR(100), ReportFromDate DATETIME, ReportToDate DATETIME,
    UserList VARCHAR(4000), EquipmentList VARCHAR(4000), FilterParameter VARCHAR(4000), OrderBy TINYINT)
  SELECT ROW_NUMBER() OVER (ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(a.LogDateTime), UNIX_TIMESTAMP(a.LogDateTime)), a.EquipmentMasterAuditTrailId) AS `Sr No`,
         DATE_FORMAT(a.LogDateTime, '%d-%m-%Y') AS `Date`, DATE_FORMAT(a.LogDateTime, '%H:%i:%s') AS `Time`,
         a.EquipmentName AS `Equipment Name`, a.UserName AS `Login Name`, a.Parameter, a.ParameterOldValue AS `Old Value`,
         a.ParameterNewValue AS `New Value`, a.Comments
  FROM EquipmentMasterAuditTrail a
  LEFT JOIN EquipmentMaster m ON m.EquipmentMasterId = a.EquipmentMasterId
  WHERE a.LogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(CompanyId, '') = '' OR m.EquipmentMasterId IS NULL OR FIND_IN_SET(m.BranchId, REPLACE(CompanyId, ' ', '')) > 0)
    AND (IFNULL(UserList, '') = '' OR FIND_IN_SET(a.UserName, UserList) > 0)
    AND (IFNULL(EquipmentList, '') = '' OR FIND_IN_SET(a.EquipmentMasterId, EquipmentList) > 0)
    AND (IFNULL(FilterParameter, '') = '' OR FIND_IN_SET(a.Parameter, FilterParameter) > 0)
  ORDER BY `Sr No`$$

-- Combined: the user and the equipment audit trails in one list: Sr No, Date, Time, Source,
-- Login Name (grouped on), Audit Trail, Equipment Name.
DROP PROCEDURE IF EXISTS App_CombinedReport_Rpt$$
CREATE PROCEDURE App_CombinedReport_Rpt(CompanyId VARCHAR(100), ReportFromDate DATETIME, ReportToDate DATETIME, UserList VARCHAR(4000))
  SELECT ROW_NUMBER() OVER (ORDER BY c.LogDateTime) AS `Sr No`, DATE_FORMAT(c.LogDateTime, '%d-%m-%Y') AS `Date`,
         DATE_FORMAT(c.LogDateTime, '%H:%i:%s') AS `Time`, c.Source, c.LoginName AS `Login Name`, c.AuditTrail AS `Audit Trail`,
         c.EquipmentName AS `Equipment Name`
  FROM (SELECT a.LogDateTime, 'User' AS Source, a.UserName AS LoginName, a.AuditTrail, '' AS EquipmentName
        FROM App_UserAuditTrail a
        WHERE IFNULL(CompanyId, '') = '' OR FIND_IN_SET(a.CompanyId, REPLACE(CompanyId, ' ', '')) > 0
        UNION ALL
        SELECT e.LogDateTime, 'Equipment', e.UserName,
               CONCAT(e.Parameter, ': ', e.ParameterOldValue, ' -> ', e.ParameterNewValue, IF(e.Comments = '', '', CONCAT(' (', e.Comments, ')'))),
               e.EquipmentName
        FROM EquipmentMasterAuditTrail e
        LEFT JOIN EquipmentMaster m ON m.EquipmentMasterId = e.EquipmentMasterId
        WHERE IFNULL(CompanyId, '') = '' OR m.EquipmentMasterId IS NULL OR FIND_IN_SET(m.BranchId, REPLACE(CompanyId, ' ', '')) > 0) c
  WHERE c.LogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(UserList, '') = '' OR FIND_IN_SET(c.LoginName, UserList) > 0)
  ORDER BY `Sr No`$$

-- Alarm audit trail (and the alarm-log page's report): Sr No, Log Date, Log Time, Equipment Name,
-- Alarm Description, AlarmType, Acknowledged, Ack Date Time, Comments, Acknowledged By, and last the
-- group (GroupBy 1 the user who acknowledged, else the equipment), which the pages do not print.
-- AlarrmType is spelled as the pages send it; '0' or empty means all.
DROP PROCEDURE IF EXISTS AlarmAuditTrail_rpt$$
CREATE PROCEDURE AlarmAuditTrail_rpt(BranchId VARCHAR(100), ReportFromDate DATETIME, ReportToDate DATETIME,
    UserList VARCHAR(4000), EquipmentList VARCHAR(4000), FilterParameter VARCHAR(4000), ReviewApproveType INT,
    GroupBy TINYINT, OrderBy TINYINT, AlarrmType VARCHAR(10))
  SELECT ROW_NUMBER() OVER (ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(a.AlarmLogDateTime), UNIX_TIMESTAMP(a.AlarmLogDateTime)), a.EquipmentMasterAlarmAuditTrailId) AS `Sr No`,
         DATE_FORMAT(a.AlarmLogDateTime, '%d-%m-%Y') AS `Log Date`, DATE_FORMAT(a.AlarmLogDateTime, '%H:%i:%s') AS `Log Time`,
         a.EquipmentName AS `Equipment Name`, a.AlarmEvent AS `Alarm Description`, a.AlarmType,
         IF(a.AcknowledgeStatus = 1, 'Yes', 'No') AS `Acknowledged`,
         IFNULL(DATE_FORMAT(a.AckDateTime, '%d-%m-%Y %H:%i:%s'), '') AS `Ack Date Time`, IFNULL(a.AckComments, '') AS `Comments`,
         IFNULL(a.AckUserId, '') AS `Acknowledged By`,
         IF(GroupBy = 1, IFNULL(a.AckUserId, ''), a.EquipmentName) AS `Group`
  FROM EquipmentMasterAlarmAuditTrail a
  LEFT JOIN EquipmentMaster m ON m.EquipmentMasterId = a.EquipmentMasterId
  WHERE a.AlarmLogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(BranchId, '') = '' OR m.EquipmentMasterId IS NULL OR FIND_IN_SET(m.BranchId, REPLACE(BranchId, ' ', '')) > 0)
    AND (IFNULL(UserList, '') = '' OR FIND_IN_SET(a.AckUserId, UserList) > 0)
    AND (IFNULL(EquipmentList, '') = '' OR FIND_IN_SET(a.EquipmentMasterId, EquipmentList) > 0)
    AND (IFNULL(FilterParameter, '') = '' OR FIND_IN_SET(a.AlarmEvent, FilterParameter) > 0)
    AND (IFNULL(AlarrmType, '') IN ('', '0') OR a.AlarmType = AlarrmType)
  ORDER BY `Sr No`$$

-- Alarm trend: per equipment and alarm, its count (the chart); then the alarms themselves in time order.
DROP PROCEDURE IF EXISTS AlarmAuditTrail_Trend_rpt$$
CREATE PROCEDURE AlarmAuditTrail_Trend_rpt(BranchId VARCHAR(100), ReportFromDate DATETIME, ReportToDate DATETIME,
    EquipmentList VARCHAR(4000), FilterParameter VARCHAR(4000))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmpAlarmTrend;
  CREATE TEMPORARY TABLE tmpAlarmTrend AS
    SELECT a.EquipmentMasterId, a.EquipmentName, a.AlarmEvent, a.AlarmLogDateTime
    FROM EquipmentMasterAlarmAuditTrail a
    LEFT JOIN EquipmentMaster m ON m.EquipmentMasterId = a.EquipmentMasterId
    WHERE a.AlarmLogDateTime BETWEEN ReportFromDate AND ReportToDate
      AND (IFNULL(BranchId, '') = '' OR m.EquipmentMasterId IS NULL OR FIND_IN_SET(m.BranchId, REPLACE(BranchId, ' ', '')) > 0)
      AND (IFNULL(EquipmentList, '') = '' OR FIND_IN_SET(a.EquipmentMasterId, EquipmentList) > 0)
      AND (IFNULL(FilterParameter, '') = '' OR FIND_IN_SET(a.AlarmEvent, FilterParameter) > 0);
  SELECT t.EquipmentName, COUNT(*) AS AlarmCount, t.AlarmEvent, t.EquipmentMasterId
  FROM tmpAlarmTrend t GROUP BY t.EquipmentMasterId, t.EquipmentName, t.AlarmEvent ORDER BY t.EquipmentMasterId, t.AlarmEvent;
  SELECT t.EquipmentName, t.AlarmLogDateTime, t.AlarmEvent FROM tmpAlarmTrend t ORDER BY t.AlarmLogDateTime;
  DROP TEMPORARY TABLE tmpAlarmTrend;
END$$

-- Reviewed / approved data-log ranges: Sr No, Date, Time, Equipment Name, User Name, Type, and the
-- range reviewed. ReviewedApproved R or A (empty: both).
DROP PROCEDURE IF EXISTS EquipmentMasterLogReviewApproveAuditTrail_rpt$$
CREATE PROCEDURE EquipmentMasterLogReviewApproveAuditTrail_rpt(BranchId BIGINT, ReportFromDate DATETIME, ReportToDate DATETIME,
    UserList VARCHAR(4000), EquipmentList VARCHAR(4000), FilterParameter VARCHAR(100), ReviewedApproved VARCHAR(100), OrderBy TINYINT)
  SELECT ROW_NUMBER() OVER (ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(r.LogDateTime), UNIX_TIMESTAMP(r.LogDateTime)), r.EquipmentMasterLogReviewId) AS `Sr No`,
         DATE_FORMAT(r.LogDateTime, '%d-%m-%Y') AS `Date`, DATE_FORMAT(r.LogDateTime, '%H:%i:%s') AS `Time`,
         m.EquipmentName AS `Equipment Name`, r.UserName AS `User Name`, IF(r.ReviewType = 'A', 'Approved', 'Reviewed') AS `Type`,
         DATE_FORMAT(r.FromDateTime, '%d-%m-%Y') AS `From Date`, DATE_FORMAT(r.FromDateTime, '%H:%i') AS `From Time`,
         DATE_FORMAT(r.ToDateTime, '%d-%m-%Y') AS `To Date`, DATE_FORMAT(r.ToDateTime, '%H:%i') AS `To Time`
  FROM EquipmentMasterLogReview r
  JOIN EquipmentMaster m ON m.EquipmentMasterId = r.EquipmentMasterId
  WHERE r.LogDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(BranchId, 0) = 0 OR m.BranchId = BranchId)
    AND (IFNULL(UserList, '') = '' OR FIND_IN_SET(r.UserName, UserList) > 0)
    AND (IFNULL(EquipmentList, '') = '' OR FIND_IN_SET(r.EquipmentMasterId, EquipmentList) > 0)
    AND (IFNULL(ReviewedApproved, '') = '' OR r.ReviewType = ReviewedApproved)
  ORDER BY `Sr No`$$

-- SMS log: Sr No, Date, Time, EquipmentName (grouped on), Mobile User Name, Mobile No, Message, Status.
-- System SMS (IsSystemSMS 1) are those of no equipment (the test messages); SMSStatus below 0 means all.
DROP PROCEDURE IF EXISTS SMSLog_Rpt$$
CREATE PROCEDURE SMSLog_Rpt(BranchId BIGINT, ReportFromDate DATETIME, ReportToDate DATETIME, EquipmentName VARCHAR(4000),
    FilterParameter VARCHAR(100), SMSStatus INT, IsSystemSMS VARCHAR(100), OrderBy TINYINT)
  SELECT ROW_NUMBER() OVER (ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(s.SMSDateTime), UNIX_TIMESTAMP(s.SMSDateTime)), s.SMSLogId) AS `Sr No`,
         DATE_FORMAT(s.SMSDateTime, '%d-%m-%Y') AS `Date`, DATE_FORMAT(s.SMSDateTime, '%H:%i:%s') AS `Time`,
         IFNULL(m.EquipmentName, '') AS EquipmentName, s.MobileUserName AS `Mobile User Name`, s.MobileNo AS `Mobile No`,
         s.SMSMessage AS `Message`, CASE s.SMSStatus WHEN 1 THEN 'Sent' WHEN 2 THEN 'Failed' ELSE 'Pending' END AS `Status`
  FROM SMSLog s
  LEFT JOIN EquipmentMaster m ON m.EquipmentMasterId = s.EquipmentMasterId
  WHERE s.SMSDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(IsSystemSMS, '0') = '1') = (s.EquipmentMasterId IS NULL)
    AND (s.EquipmentMasterId IS NULL OR IFNULL(BranchId, 0) = 0 OR m.BranchId = BranchId)
    AND (IFNULL(EquipmentName, '') = '' OR FIND_IN_SET(s.EquipmentMasterId, EquipmentName) > 0)
    AND (IFNULL(FilterParameter, '') = '' OR s.SMSMessage LIKE CONCAT('%', FilterParameter, '%'))
    AND (IFNULL(SMSStatus, -1) < 0 OR s.SMSStatus = SMSStatus)
  ORDER BY `Sr No`$$

-- E-mail log, as SMSLog_Rpt (EmailAuditTrailPdfReport is that page on this procedure): the sender
-- in the user column, which the system report (IsSystemSMS 1) renames as it does the SMS one.
-- EmailSubject and EmailToAddress filter as FilterParameter does the message.
DROP PROCEDURE IF EXISTS EmailLog_Rpt$$
CREATE PROCEDURE EmailLog_Rpt(BranchId BIGINT, ReportFromDate DATETIME, ReportToDate DATETIME, EquipmentName VARCHAR(4000),
    FilterParameter VARCHAR(100), SMSStatus INT, IsSystemSMS VARCHAR(100), OrderBy TINYINT,
    EmailSubject VARCHAR(4000), EmailToAddress VARCHAR(4000))
  SELECT ROW_NUMBER() OVER (ORDER BY IF(OrderBy = 1, -UNIX_TIMESTAMP(e.EmailDateTime), UNIX_TIMESTAMP(e.EmailDateTime)), e.EmailLogId) AS `Sr No`,
         DATE_FORMAT(e.EmailDateTime, '%d-%m-%Y') AS `Date`, DATE_FORMAT(e.EmailDateTime, '%H:%i:%s') AS `Time`,
         IFNULL(m.EquipmentName, '') AS EquipmentName, e.EmailFromAddress AS `Mobile User Name`, e.EmailToAddress AS `To Address`,
         CONCAT(e.EmailSubject, ': ', e.EmailMessage) AS `Message`,
         CASE e.EmailStatus WHEN 1 THEN 'Sent' WHEN 2 THEN 'Failed' ELSE 'Pending' END AS `Status`
  FROM EmailLog e
  LEFT JOIN EquipmentMaster m ON m.EquipmentMasterId = e.EquipmentMasterId
  WHERE e.EmailDateTime BETWEEN ReportFromDate AND ReportToDate
    AND (IFNULL(IsSystemSMS, '0') = '1') = (e.EquipmentMasterId IS NULL)
    AND (e.EquipmentMasterId IS NULL OR IFNULL(BranchId, 0) = 0 OR m.BranchId = BranchId)
    AND (IFNULL(EquipmentName, '') = '' OR FIND_IN_SET(e.EquipmentMasterId, EquipmentName) > 0)
    AND (IFNULL(FilterParameter, '') = '' OR e.EmailMessage LIKE CONCAT('%', FilterParameter, '%'))
    AND (IFNULL(SMSStatus, -1) < 0 OR e.EmailStatus = SMSStatus)
    AND (IFNULL(EmailSubject, '') = '' OR e.EmailSubject LIKE CONCAT('%', EmailSubject, '%'))
    AND (IFNULL(EmailToAddress, '') = '' OR e.EmailToAddress LIKE CONCAT('%', EmailToAddress, '%'))
  ORDER BY `Sr No`$$

DELIMITER ;
