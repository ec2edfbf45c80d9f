-- ICDAS_3_0: the site's frame and sign-in: users, user groups, the menu and its rights, the routes,
-- and the procedures of the login, the menu, the branch change and the home page. MariaDB's dialect
-- (SQL Server stand-in); safe to load more than once.
-- Seed: the administrator (login admin, password admin@123), its group with every right on every
-- menu entry, the menu, and the routes of every page.
USE ICDAS_3_0;

CREATE TABLE IF NOT EXISTS App_UserGroup (
  UserGroupId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyId BIGINT NOT NULL DEFAULT 1,
  UserGroupName VARCHAR(100) NOT NULL,
  UserGroupDetails VARCHAR(255) NOT NULL DEFAULT '',
  RecordStatus TINYINT NOT NULL DEFAULT 0
);

-- LoginName and LoginPassword are stored as clsCryptography.Encrypt gives them (the code compares
-- them so). CompanyId is the user's own branch (App_Company.BranchId), AccessibleCompanyId the
-- comma list of the branches the user may change to. RecordStatus: 0 active, 1 not active, 2 locked;
-- UserLockCount counts the failed sign-ins since the last good one.
CREATE TABLE IF NOT EXISTS App_UserMaster (
  UserId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyId BIGINT NOT NULL DEFAULT 1,
  UserGroupId BIGINT NOT NULL,
  UserName VARCHAR(100) NOT NULL,
  LoginName VARCHAR(100) NOT NULL UNIQUE,
  LoginPassword VARCHAR(100) NOT NULL,
  PasswordFrequency SMALLINT NOT NULL DEFAULT 0,
  AccessibleCompanyId VARCHAR(300) NOT NULL DEFAULT '',
  RecordStatus TINYINT NOT NULL DEFAULT 0,
  UserLockCount TINYINT NOT NULL DEFAULT 0,
  LastPasswordChange DATETIME NULL,
  AuditTrail TINYINT NOT NULL DEFAULT 1
);

-- The menu (ucMneu): entries of MenuGroup '0' head a group of the entries whose MenuGroup is their
-- MenuCode; MenuPageName is the route the entry opens. MenuLevelType P heads, C opens a page;
-- MenuType the rights an entry knows (ALL, or letters of V A E S D P).
CREATE TABLE IF NOT EXISTS App_ProjectMenu (
  ProjectMenuId BIGINT AUTO_INCREMENT PRIMARY KEY,
  ProjectId INT NOT NULL DEFAULT 1,
  MenuCode VARCHAR(6) NOT NULL UNIQUE,
  MenuGroup VARCHAR(6) NOT NULL DEFAULT '0',
  MenuName VARCHAR(100) NOT NULL,
  MenuPageName VARCHAR(100) NOT NULL DEFAULT '',
  MenuImagePath VARCHAR(100) NOT NULL DEFAULT '',
  MenuLevel TINYINT NOT NULL DEFAULT 1,
  MenuLevelType CHAR(1) NOT NULL DEFAULT 'C',
  MenuType VARCHAR(10) NOT NULL DEFAULT 'ALL',
  MenuOrder INT NOT NULL DEFAULT 0,
  MenuLock TINYINT NOT NULL DEFAULT 0
);

-- A user group's rights on a menu entry; the menu hands them on as MenuAccess, "VAESDP" as 0/1
-- (view, add, edit, save, delete, print), the value of Session["AccessRight"].
CREATE TABLE IF NOT EXISTS App_UserGroupAccess (
  AccessId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CompanyId BIGINT NOT NULL DEFAULT 1,
  UserGroupId BIGINT NOT NULL,
  MenuCode VARCHAR(6) NOT NULL,
  ViewAccess TINYINT NOT NULL DEFAULT 0,
  AddAccess TINYINT NOT NULL DEFAULT 0,
  EditAccess TINYINT NOT NULL DEFAULT 0,
  SaveAccess TINYINT NOT NULL DEFAULT 0,
  DeleteAccess TINYINT NOT NULL DEFAULT 0,
  PrintAccess TINYINT NOT NULL DEFAULT 0,
  UNIQUE KEY UX_App_UserGroupAccess (UserGroupId, MenuCode)
);

-- A branch with its business unit and company: App_Company's levels are 1 company, 2 business
-- unit, 3 branch, GroupId the BranchId of the level above. A level missing above stands for itself.
CREATE OR REPLACE VIEW App_BranchHierarchy AS
  SELECT b.BranchId, b.CompanyName AS BranchName, b.CompanyCode,
         COALESCE(g.BranchId, b.BranchId) AS BusinessUnitId, COALESCE(g.CompanyName, b.CompanyName) AS BusinessUnitName,
         COALESCE(c.BranchId, g.BranchId, b.BranchId) AS CompanyId,
         COALESCE(c.CompanyName, g.CompanyName, b.CompanyName) AS CompanyName
  FROM App_Company b
  LEFT JOIN App_Company g ON g.BranchId = b.GroupId AND g.BranchId <> b.BranchId
  LEFT JOIN App_Company c ON c.BranchId = g.GroupId AND c.BranchId <> g.BranchId;

INSERT INTO App_UserGroup (UserGroupId, CompanyId, UserGroupName, UserGroupDetails)
  SELECT 1, 1, 'Administrator', 'Every right on every menu entry' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM App_UserGroup);

-- admin / admin@123, encrypted with clsCryptography.Encrypt.
INSERT IGNORE INTO App_UserMaster (CompanyId, UserGroupId, UserName, LoginName, LoginPassword, AccessibleCompanyId, LastPasswordChange)
  VALUES (1, 1, 'Administrator', 'QEJFXPP1HWI=', 'jKPJW7gPSKW01cGVb6L2+g==', '1', NOW());

INSERT IGNORE INTO App_ProjectMenu (MenuCode, MenuGroup, MenuName, MenuPageName, MenuImagePath, MenuLevel, MenuLevelType, MenuType, MenuOrder) VALUES
  ('RT', '0', 'Real Time', '', 'fa fa-desktop', 1, 'P', 'ALL', 100),
  ('RT01', 'RT', 'Real Time Summary', 'Main', '', 2, 'C', 'V', 101),
  ('RT02', 'RT', 'Real Time Display', 'RealTimeDisplay', '', 2, 'C', 'ALL', 102),
  ('RT03', 'RT', 'I/O Status', 'RealTimeIOStatus', '', 2, 'C', 'V', 103),
  ('RT04', 'RT', 'Running Hours', 'RealTimeRunningHours', '', 2, 'C', 'V', 104),
  ('DL', '0', 'Data Log Analysis', '', 'fa fa-line-chart', 1, 'P', 'ALL', 200),
  ('DL01', 'DL', 'View Data Log', 'ViewDataLog', '', 2, 'C', 'VP', 201),
  ('DL02', 'DL', 'Review Data Log', 'ReviewDataLog', '', 2, 'C', 'VSP', 202),
  ('DL03', 'DL', 'Approve Data Log', 'ApproveDataLog', '', 2, 'C', 'VSP', 203),
  ('DL04', 'DL', 'View Reviewed Data Log', 'ViewReviewedDataLog', '', 2, 'C', 'VP', 204),
  ('DL05', 'DL', 'View Approved Data Log', 'ViewApprovedDataLog', '', 2, 'C', 'VP', 205),
  ('DL06', 'DL', 'Alarm Log', 'AlarmLog', '', 2, 'C', 'VSP', 206),
  ('DL07', 'DL', 'MKT Analysis', 'MKTAnalysis', '', 2, 'C', 'VP', 207),
  ('DL08', 'DL', 'Archive Data Log', 'ArchiveDataLog', '', 2, 'C', 'VP', 208),
  ('DL09', 'DL', 'Archive Alarm Log', 'ArchiveAlarmLog', '', 2, 'C', 'VP', 209),
  ('DL10', 'DL', 'History Data Log', 'HistoryDataLog', '', 2, 'C', 'VP', 210),
  ('DL11', 'DL', 'History Alarm Log', 'HistoryAlarmLog', '', 2, 'C', 'VP', 211),
  ('RP', '0', 'Reports', '', 'fa fa-file-text', 1, 'P', 'ALL', 300),
  ('RP01', 'RP', 'User Audit Trail', 'UserAuditTrail', '', 2, 'C', 'VP', 301),
  ('RP02', 'RP', 'Equipment Audit Trail', 'EquipmentAuditTrail', '', 2, 'C', 'VP', 302),
  ('RP03', 'RP', 'Email Audit Trail', 'EmailAuditTrail', '', 2, 'C', 'VP', 303),
  ('RP04', 'RP', 'SMS Audit Trail', 'SMSAuditTrail', '', 2, 'C', 'VP', 304),
  ('RP05', 'RP', 'Alarm Audit Trail', 'AlarmAuditTrail', '', 2, 'C', 'VP', 305),
  ('RP06', 'RP', 'Alarm Trend', 'AlarmTrend', '', 2, 'C', 'VP', 306),
  ('RP07', 'RP', 'Reviewed / Approved Audit Trail', 'ReviewedApprovedAuditTrail', '', 2, 'C', 'VP', 307),
  ('RP08', 'RP', 'Combined Audit Trail', 'CombinedAuditTrail', '', 2, 'C', 'VP', 308),
  ('RP09', 'RP', 'Archive Alarm Audit Trail', 'ArchiveAlarmAuditTrail', '', 2, 'C', 'VP', 309),
  ('CF', '0', 'Configuration', '', 'fa fa-cogs', 1, 'P', 'ALL', 400),
  ('CF01', 'CF', 'Equipment Action', 'EquipmentAction', '', 2, 'C', 'ALL', 401),
  ('CF02', 'CF', 'Equipment Document', 'EquipmentDocument', '', 2, 'C', 'ALL', 402),
  ('CF03', 'CF', 'Component Set Hours', 'ComponentSetHours', '', 2, 'C', 'ALL', 403),
  ('CF04', 'CF', 'Email / SMS Alert', 'EmailSmsAlert', '', 2, 'C', 'ALL', 404),
  ('CF05', 'CF', 'Door Access Users', 'DoorAccessUsers', '', 2, 'C', 'ALL', 405),
  ('AD', '0', 'Administration', '', 'fa fa-wrench', 1, 'P', 'ALL', 500),
  ('AD01', 'AD', 'Application Setup', 'ApplicationSetup', '', 2, 'C', 'ALL', 501),
  ('AD02', 'AD', 'Company', 'Company', '', 2, 'C', 'ALL', 502),
  ('AD03', 'AD', 'Business Unit', 'BusinessUnitMaster', '', 2, 'C', 'ALL', 503),
  ('AD04', 'AD', 'Department', 'Department', '', 2, 'C', 'ALL', 504),
  ('AD05', 'AD', 'Backup', 'Backup', '', 2, 'C', 'ALL', 505),
  ('AD06', 'AD', 'Data Archive', 'DataArchive', '', 2, 'C', 'ALL', 506),
  ('AD07', 'AD', 'Restore History Database', 'Restore_History_Database', '', 2, 'C', 'ALL', 507),
  ('AD08', 'AD', 'System Diagnosis', 'SystemDiagnosis', '', 2, 'C', 'V', 508),
  ('AD09', 'AD', 'Company Master', 'CompanyMaster', '', 2, 'C', 'ALL', 509),
  ('AD10', 'AD', 'Unit Master', 'UnitMaster', '', 2, 'C', 'ALL', 510),
  ('AD11', 'AD', 'Currency', 'Currency', '', 2, 'C', 'ALL', 511),
  ('AD12', 'AD', 'Branch Master', 'BranchMaster', '', 2, 'C', 'ALL', 512),
  ('UM', '0', 'User Management', '', 'fa fa-users', 1, 'P', 'ALL', 600),
  ('UM01', 'UM', 'User Group', 'UserGroup', '', 2, 'C', 'ALL', 601),
  ('UM02', 'UM', 'User Master', 'UserMaster', '', 2, 'C', 'ALL', 602),
  ('UM03', 'UM', 'Change Password', 'LoginChangePassword', '', 2, 'C', 'VS', 603),
  ('CI', '0', 'Company Information', 'Company_Information', 'fa fa-info-circle', 1, 'C', 'V', 700);

-- The administrator group holds every right on every menu entry, new ones included.
INSERT IGNORE INTO App_UserGroupAccess (CompanyId, UserGroupId, MenuCode, ViewAccess, AddAccess, EditAccess, SaveAccess, DeleteAccess, PrintAccess)
  SELECT 1, 1, m.MenuCode, 1, 1, 1, 1, 1, 1 FROM App_ProjectMenu m;

-- Routes: every name the code redirects to, links to or opens, and every menu page. The URL is the
-- name, one segment, so the relative links of the menu and the pages resolve from any page.
INSERT IGNORE INTO App_ProjectRoute (RouteName, RouteUrl, PhysicalFile, RouteDefaults) VALUES
  ('LoginValidation', 'LoginValidation', '~/LoginValidation.aspx', ''),
  ('Main', 'Main', '~/ICDAS_3_0/Real_Time/RealTimeSummary.aspx', 'Access=100000'),
  ('RestoreDB', 'RestoreDB', '~/RestoreDB.aspx', ''),
  ('ChangePassword', 'ChangePassword', '~/Register.aspx', 'StrongPassword=Y'),
  ('LoginChangePassword', 'LoginChangePassword', '~/LoginChangePassword.aspx', 'Access=100100;StrongPassword=Y'),
  ('LogOut', 'LogOut', '~/LogOut.aspx', ''),
  ('ChangeBranch', 'ChangeBranch', '~/ChangeBranch.aspx', ''),
  ('PageError', 'PageError', '~/PageError.aspx', ''),
  ('PageNotFound', 'PageNotFound', '~/PageNotFound.aspx', ''),
  ('RealTimeDisplay', 'RealTimeDisplay', '~/ICDAS_3_0/Real_Time/RealTimeDisplay.aspx', 'Access=111111'),
  ('RealTimeIOStatus', 'RealTimeIOStatus', '~/ICDAS_3_0/Real_Time/RealTimeIOStatus.aspx', 'Access=100000'),
  ('RealTimeRunningHours', 'RealTimeRunningHours', '~/ICDAS_3_0/Real_Time/RealTimeRunningHours.aspx', 'Access=100000'),
  ('OnlineGraphData', 'OnlineGraphData', '~/ICDAS_3_0/Real_Time/OnlineGraphData.aspx', ''),
  ('ViewDataLog', 'ViewDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100001;BookType=VDL;DBType=0'),
  ('ReviewDataLog', 'ReviewDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100101;BookType=RVDL;DBType=0'),
  ('ApproveDataLog', 'ApproveDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100101;BookType=AVDL;DBType=0'),
  ('ViewReviewedDataLog', 'ViewReviewedDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100001;BookType=VRDL;DBType=0'),
  ('ViewApprovedDataLog', 'ViewApprovedDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100001;BookType=VADL;DBType=0'),
  ('ArchiveDataLog', 'ArchiveDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100001;BookType=VDL;DBType=1'),
  ('HistoryDataLog', 'HistoryDataLog', '~/ICDAS_3_0/Data_Log_Analysis/DataLog.aspx', 'Access=100001;BookType=VDL;DBType=2'),
  ('AlarmLog', 'AlarmLog', '~/ICDAS_3_0/Data_Log_Analysis/AlarmLog.aspx', 'Access=100101;DBType=0'),
  ('ArchiveAlarmLog', 'ArchiveAlarmLog', '~/ICDAS_3_0/Data_Log_Analysis/AlarmLog.aspx', 'Access=100001;DBType=1'),
  ('HistoryAlarmLog', 'HistoryAlarmLog', '~/ICDAS_3_0/Data_Log_Analysis/AlarmLog.aspx', 'Access=100001;DBType=2'),
  ('MKTAnalysis', 'MKTAnalysis', '~/ICDAS_3_0/Data_Log_Analysis/MKTAnalysis.aspx', 'Access=100001;DBType=0'),
  ('ViewDataLogPdfReport', 'ViewDataLogPdfReport', '~/ICDAS_3_0/Data_Log_Analysis/ViewDataLogPdfReport.aspx', ''),
  ('ViewReviewedDataLogPdfReport', 'ViewReviewedDataLogPdfReport', '~/ICDAS_3_0/Data_Log_Analysis/ViewReviewedDataLogPdfReport.aspx', ''),
  ('ViewApprovedDataLogPdfReport', 'ViewApprovedDataLogPdfReport', '~/ICDAS_3_0/Data_Log_Analysis/ViewApprovedDataLogPdfReport.aspx', ''),
  ('ReviewDataLogPdfReport', 'ReviewDataLogPdfReport', '~/ICDAS_3_0/Data_Log_Analysis/ReviewDataLogPdfReport.aspx', ''),
  ('ApproveDataLogPdfReport', 'ApproveDataLogPdfReport', '~/ICDAS_3_0/Data_Log_Analysis/ApproveDataLogPdfReport.aspx', ''),
  ('MKTAnalysisPdfReport', 'MKTAnalysisPdfReport', '~/ICDAS_3_0/Data_Log_Analysis/MKTAnalysisPdfReport.aspx', ''),
  ('UserAuditTrail', 'UserAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=UAT;DBType=0'),
  ('EquipmentAuditTrail', 'EquipmentAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=EAT;DBType=0'),
  ('EmailAuditTrail', 'EmailAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=EMAT;DBType=0'),
  ('SMSAuditTrail', 'SMSAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=SMSAT;DBType=0'),
  ('AlarmAuditTrail', 'AlarmAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=AAT;DBType=0'),
  ('AlarmTrend', 'AlarmTrend', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=ATR;DBType=0'),
  ('ReviewedApprovedAuditTrail', 'ReviewedApprovedAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=RAAT;DBType=0'),
  ('CombinedAuditTrail', 'CombinedAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=CAT;DBType=0'),
  ('ArchiveAlarmAuditTrail', 'ArchiveAlarmAuditTrail', '~/ICDAS_3_0/App_Reports/ReportBuilder.aspx', 'Access=100001;BookType=AAT;DBType=1'),
  ('UserAuditTrailPdfReport', 'UserAuditTrailPdfReport', '~/ICDAS_3_0/App_Reports/UserAuditTrailPdfReport.aspx', ''),
  ('EquipmentAuditTrailPdfReport', 'EquipmentAuditTrailPdfReport', '~/ICDAS_3_0/App_Reports/EquipmentAuditTrailPdfReport.aspx', ''),
  ('SMSAuditTrailPdfReport', 'SMSAuditTrailPdfReport', '~/ICDAS_3_0/SmsAuditTrailPdfReport.aspx', ''),
  ('AlarmAuditTrailPdfReport', 'AlarmAuditTrailPdfReport', '~/ICDAS_3_0/App_Reports/AlarmAuditTrailPdfReport.aspx', ''),
  ('AlarmLogPdfReport', 'AlarmLogPdfReport', '~/ICDAS_3_0/App_Reports/AlarmLogPdfReport.aspx', ''),
  ('AlarmLogTrendPdfReport', 'AlarmLogTrendPdfReport', '~/ICDAS_3_0/App_Reports/AlarmLogTrendPdfReport.aspx', ''),
  ('ReviewedApprovedAuditTrailPdfReport', 'ReviewedApprovedAuditTrailPdfReport', '~/ICDAS_3_0/App_Reports/ReviewedApprovedAuditTrailPdfReport.aspx', ''),
  ('CombinedAuditTrailPdfReport', 'CombinedAuditTrailPdfReport', '~/ICDAS_3_0/App_Reports/CombinedAuditTrailPdfReport.aspx', ''),
  ('EmailSMSAlertPdfReport', 'EmailSMSAlertPdfReport', '~/ICDAS_3_0/App_Reports/EmailSMSAlertPdfReport.aspx', ''),
  ('EquipConfigPdfReport', 'EquipConfigPdfReport', '~/ICDAS_3_0/App_Reports/EquipConfigPdfReport.aspx', ''),
  ('EquipmentAction', 'EquipmentAction', '~/ICDAS_3_0/Configuration/EquipmentAction.aspx', 'Access=111111'),
  ('EquipmentDocument', 'EquipmentDocument', '~/ICDAS_3_0/Configuration/EquipmentDocument.aspx', 'Access=111111;SearchCode=EquipmentDocument'),
  ('ComponentSetHours', 'ComponentSetHours', '~/ICDAS_3_0/Configuration/ComponentSetHours.aspx', 'Access=111111;SearchCode=ComponentSetHours'),
  ('EmailSmsAlert', 'EmailSmsAlert', '~/ICDAS_3_0/Configuration/EmailSmsAlert.aspx', 'Access=111111;SearchCode=EmailSmsAlert'),
  ('DoorAccessUsers', 'DoorAccessUsers', '~/WELRANO_3_0/Configuration/DoorAccessUsers.aspx', 'Access=111111;SearchCode=DoorAccessUsers'),
  ('ApplicationSetup', 'ApplicationSetup', '~/ICDAS_3_0/Administrator/ApplicationSetup.aspx', 'Access=111111'),
  ('Company', 'Company', '~/ICDAS_3_0/Administrator/Company.aspx', 'Access=111111'),
  ('BusinessUnitMaster', 'BusinessUnitMaster', '~/ICDAS_3_0/Administrator/BusinessUnitMaster.aspx', 'Access=111111;CompanyLevel=2;GroupId=1;SearchCode=BusinessUnitMaster'),
  ('Department', 'Department', '~/ICDAS_3_0/Administrator/Department.aspx', 'Access=111111;CompanyLevel=3;SearchCode=Department'),
  ('Backup', 'Backup', '~/ICDAS_3_0/Administrator/Backup.aspx', 'Access=111111'),
  ('DataArchive', 'DataArchive', '~/ICDAS_3_0/Administrator/DataArchive.aspx', 'Access=111111'),
  ('Restore_History_Database', 'Restore_History_Database', '~/ICDAS_3_0/Administrator/Restore_History_Database.aspx', 'Access=111111'),
  ('SystemDiagnosis', 'SystemDiagnosis', '~/ICDAS_3_0/Administrator/SystemDiagnosis.aspx', 'Access=100000'),
  ('Company_Information', 'Company_Information', '~/ICDAS_3_0/Administrator/CompanyInformation.aspx', 'Access=100000'),
  ('CompanyMaster', 'CompanyMaster', '~/Administration/Company.aspx', 'Access=111111;CompanyLevel=1;MaxLevel=3;MaxReg=1;SearchCode=CompanyMaster'),
  ('BranchMaster', 'BranchMaster', '~/Administration/Company.aspx', 'Access=111111;CompanyLevel=3;MaxLevel=3;MaxReg=2;SearchCode=BranchMaster'),
  ('UnitMaster', 'UnitMaster', '~/Administration/UnitMaster.aspx', 'Access=111111;SearchCode=UnitMaster'),
  ('Currency', 'Currency', '~/BrasaRen/Administration/Currency.aspx', 'Access=111111;SearchCode=Currency'),
  ('UserGroup', 'UserGroup', '~/Administration/UserGroup.aspx', 'Access=111111;SearchCode=UserGroup'),
  ('UserMaster', 'UserMaster', '~/Administration/UserMaster.aspx', 'Access=111111;CompanyLevel=4;StrongPassword=Y;SearchCode=UserMaster');

DELIMITER $$

-- The user of an encrypted login name, with the application's sign-in settings and the user's
-- branch, business unit and company.
DROP PROCEDURE IF EXISTS App_Users_Login$$
CREATE PROCEDURE App_Users_Login(txtLoginName VARCHAR(100))
  SELECT u.UserId, u.UserName, u.LoginName, u.LoginPassword, u.RecordStatus, u.UserLockCount, u.LastPasswordChange,
         u.AuditTrail, u.UserGroupId, u.AccessibleCompanyId, s.LoginAttempt, s.PasswordFrequency AS AppPasswordFrequency,
         s.LoginType, h.BranchId, h.BranchName, h.CompanyCode, h.BusinessUnitId, h.BusinessUnitName, h.CompanyId, h.CompanyName
  FROM App_UserMaster u
  LEFT JOIN App_BranchHierarchy h ON h.BranchId = u.CompanyId
  LEFT JOIN App_ApplicationSetup s ON s.ApplicationSetupId = (SELECT MIN(a.ApplicationSetupId) FROM App_ApplicationSetup a)
  WHERE u.LoginName = txtLoginName$$

-- Records a sign-in: VL (valid) clears the failed count; IVL / IVLLD (wrong password, here or at
-- the LDAP check) count one more failure and LA (the last allowed one) also locks the account;
-- a failed sign-in holds no session, so its App_Users_Login_Temp row goes.
DROP PROCEDURE IF EXISTS App_Users_Update_Login_Status$$
CREATE PROCEDURE App_Users_Update_Login_Status(txtLoginName VARCHAR(100), strLoginName VARCHAR(100),
    txtUserName VARCHAR(100), LoginType VARCHAR(5), AuditTrail TINYINT)
BEGIN
  IF LoginType = 'VL' THEN
    UPDATE App_UserMaster u SET u.UserLockCount = 0 WHERE u.LoginName = txtLoginName;
  ELSE
    UPDATE App_UserMaster u SET u.UserLockCount = u.UserLockCount + 1,
        u.RecordStatus = IF(LoginType = 'LA', 2, u.RecordStatus)
    WHERE u.LoginName = txtLoginName;
    DELETE FROM App_Users_Login_Temp WHERE App_Users_Login_Temp.LoginName = txtLoginName;
  END IF;
  INSERT INTO App_UserAuditTrail (CompanyId, UserName, Name, AuditTrail)
  VALUES (IFNULL((SELECT u.CompanyId FROM App_UserMaster u WHERE u.LoginName = txtLoginName), 0),
          IFNULL(strLoginName, ''), IFNULL(txtUserName, ''),
          CASE LoginType WHEN 'VL' THEN 'ULOGIN' WHEN 'LA' THEN 'ULOCK' ELSE 'UIL' END);
END$$

-- Changes the password when the current one matches (ReturnId 0), else ReturnId 1.
DROP PROCEDURE IF EXISTS App_Users_Password_Change$$
CREATE PROCEDURE App_Users_Password_Change(txtLoginName VARCHAR(100), strLoginName VARCHAR(100), txtUserName VARCHAR(100),
    txtPassword VARCHAR(100), txtNewPassword VARCHAR(100), AuditTrail TINYINT, OUT ReturnId TINYINT, OUT ReturnMessage VARCHAR(255))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM App_UserMaster u WHERE u.LoginName = txtLoginName AND u.LoginPassword = txtPassword) THEN
    SET ReturnId = 1, ReturnMessage = 'INVALID CURRENT PASSWORD';
  ELSE
    UPDATE App_UserMaster u SET u.LoginPassword = txtNewPassword, u.LastPasswordChange = NOW() WHERE u.LoginName = txtLoginName;
    INSERT INTO App_UserAuditTrail (CompanyId, UserName, Name, AuditTrail)
      SELECT u.CompanyId, IFNULL(strLoginName, ''), IFNULL(txtUserName, ''), 'UCPWD' FROM App_UserMaster u WHERE u.LoginName = txtLoginName;
    SET ReturnId = 0, ReturnMessage = 'PASSWORD CHANGED SUCCESSFULLY';
  END IF;
END$$

-- The application setup; RecordKeyId 0 or none gives every row.
DROP PROCEDURE IF EXISTS App_ApplicationSetup_List$$
CREATE PROCEDURE App_ApplicationSetup_List(RecordKeyId BIGINT)
  SELECT s.* FROM App_ApplicationSetup s
  WHERE IFNULL(RecordKeyId, 0) = 0 OR s.ApplicationSetupId = RecordKeyId$$

-- The menu entries a user group may view, with its rights on each as MenuAccess; a heading (MenuLevelType
-- P) also when one of its pages is viewable to the group.
DROP PROCEDURE IF EXISTS App_ProjectMenu_List$$
CREATE PROCEDURE App_ProjectMenu_List(UserGroupId BIGINT, MenuLock TINYINT)
  SELECT m.MenuCode, m.MenuGroup, m.MenuName, m.MenuPageName, m.MenuImagePath, m.MenuLevel, m.MenuLevelType,
         CONCAT(a.ViewAccess, a.AddAccess, a.EditAccess, a.SaveAccess, a.DeleteAccess, a.PrintAccess) AS MenuAccess
  FROM App_ProjectMenu m
  LEFT JOIN App_UserGroupAccess a ON a.MenuCode = m.MenuCode AND a.UserGroupId = UserGroupId
  WHERE m.MenuLock = IFNULL(MenuLock, 0) AND (a.ViewAccess = 1 OR m.MenuLevelType = 'P' AND EXISTS (SELECT 1 FROM App_ProjectMenu p
    JOIN App_UserGroupAccess pa ON pa.MenuCode = p.MenuCode AND pa.UserGroupId = UserGroupId WHERE p.MenuGroup = m.MenuCode AND pa.ViewAccess = 1))
  ORDER BY m.MenuOrder, m.ProjectMenuId$$

-- The branches of a comma list of BranchIds, with their business units and companies.
DROP PROCEDURE IF EXISTS App_Company_Accesible_List$$
CREATE PROCEDURE App_Company_Accesible_List(AccessibleCompanyIds VARCHAR(1000), CompanyId VARCHAR(50))
  SELECT h.BranchId, h.BranchName, h.CompanyCode, h.BusinessUnitId, h.BusinessUnitName, h.CompanyId, h.CompanyName
  FROM App_BranchHierarchy h
  WHERE FIND_IN_SET(h.BranchId, REPLACE(IFNULL(AccessibleCompanyIds, ''), ' ', '')) > 0
  ORDER BY h.BranchName$$

-- The home page's alarm column: per equipment of the branch (in the order of
-- EquipmentMaster_RealTimeSummary), its alarms waiting for acknowledgement as four digits.
DROP PROCEDURE IF EXISTS EquipmentMaster_HomePage_Display$$
CREATE PROCEDURE EquipmentMaster_HomePage_Display(BranchId BIGINT)
  SELECT m.EquipmentMasterId, LPAD(COUNT(a.EquipmentMasterAlarmAuditTrailId), 4, '0') AS ALCount
  FROM EquipmentMaster m
  LEFT JOIN EquipmentMasterAlarmAuditTrail a ON a.EquipmentMasterId = m.EquipmentMasterId AND a.AcknowledgeStatus = 0
  WHERE m.BranchId = BranchId
  GROUP BY m.EquipmentMasterId
  ORDER BY m.EquipmentMasterId$$

-- The home page's cards: the equipment of the branch (EquipmentMasterId 0 or none: all of it) with
-- its online status, type group, set values and limits, and its first two channels (ids matched
-- against XMLData/REALTIME/<id>_REALTIME.xml; EquipmentType and EquipmentMasterParameter are in
-- ICDAS_3_0_Service.sql).
DROP PROCEDURE IF EXISTS EquipmentMaster_RealTimeSummary$$
CREATE PROCEDURE EquipmentMaster_RealTimeSummary(EquipmentMasterId BIGINT, BranchId BIGINT)
  SELECT m.EquipmentMasterId, m.EquipmentName, m.EquipmentOnlineStatus, t.EquipmentTypeGroup,
         (SELECT p.EquipmentMasterParameterId FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 1 LIMIT 1) AS ParameterId1,
         (SELECT p.ParameterName FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 1 LIMIT 1) AS ParameterName1,
         m.TempratureSetValue, m.TempratureUpperLimit, m.TempratureLowerLimit,
         (SELECT p.EquipmentMasterParameterId FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 2 LIMIT 1) AS ParameterId2,
         (SELECT p.ParameterName FROM EquipmentMasterParameter p
          WHERE p.EquipmentMasterId = m.EquipmentMasterId AND p.ParameterOrder = 2 LIMIT 1) AS ParameterName2,
         m.HumiditySetValue, m.HumidityUpperLimit, m.HumidityLowerLimit
  FROM EquipmentMaster m LEFT JOIN EquipmentType t ON t.EquipmentType = m.EquipmentType
  WHERE m.BranchId = BranchId AND (IFNULL(EquipmentMasterId, 0) = 0 OR m.EquipmentMasterId = EquipmentMasterId)
  ORDER BY m.EquipmentMasterId$$

DELIMITER ;
