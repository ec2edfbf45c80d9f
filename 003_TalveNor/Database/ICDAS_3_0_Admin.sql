-- ICDAS_3_0: the administration masters: the search definitions of the search grid, the
-- toolbar's reports, company levels, units, user groups and their rights, users, currency.
-- MariaDB's dialect (SQL Server stand-in); safe to load more than once. Loaded before
-- ICDAS_3_0_Site.sql (its tables App_UserGroup, App_UserMaster, App_ProjectMenu are used here only
-- inside procedures).
USE ICDAS_3_0;

-- ucSearchGrid's definitions (CALVIVIO_DataLayer.GetProjectSearchDataSet, route value SearchCode):
-- SearchQuery "procedure#name|value|type|size|direction,...", SearchColumns "Heading@Width@Align,..."
-- (Col1 the record id, Col2 the total count), SearchDelete the toolbar's delete, its first
-- parameter's value "@ColN" the grid column of the ids (several ids are joined with '@').
CREATE TABLE IF NOT EXISTS App_ProjectSearch (
  SearchCode VARCHAR(50) NOT NULL PRIMARY KEY,
  SearchQuery VARCHAR(1000) NOT NULL DEFAULT '',
  SearchColumns VARCHAR(1000) NOT NULL DEFAULT '',
  SearchDelete VARCHAR(1000) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS App_Geographical (
  GeographicalId BIGINT AUTO_INCREMENT PRIMARY KEY,
  GeographicalLevel TINYINT NOT NULL DEFAULT 6,
  GeographicalName VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS App_UnitMaster (
  UnitId BIGINT AUTO_INCREMENT PRIMARY KEY,
  UnitName VARCHAR(100) NOT NULL,
  UnitNameAlias VARCHAR(100) NOT NULL DEFAULT '',
  UnitDetails VARCHAR(255) NOT NULL DEFAULT '',
  ModifiedBy VARCHAR(100) NOT NULL DEFAULT '',
  ModifiedOn DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS App_Currency (
  CurrencyId BIGINT AUTO_INCREMENT PRIMARY KEY,
  CurrencyCode VARCHAR(10) NOT NULL,
  CurrencyName VARCHAR(50) NOT NULL,
  CurrencySub VARCHAR(50) NOT NULL DEFAULT '',
  CurrencyValue DOUBLE NOT NULL DEFAULT 1,
  ConversionFactor VARCHAR(2) NOT NULL DEFAULT '',
  BaseCurrency TINYINT NOT NULL DEFAULT 0,
  RecordStatus TINYINT NOT NULL DEFAULT 0,
  ModifiedBy VARCHAR(100) NOT NULL DEFAULT '',
  ModifiedOn DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The address and registry lines of a company level (Administration/Company.aspx).
ALTER TABLE App_Company
  ADD COLUMN IF NOT EXISTS CompanyAddress VARCHAR(255) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS GeographicalId BIGINT NOT NULL DEFAULT 0,
  ADD COLUMN IF NOT EXISTS Pincode VARCHAR(25) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Telephone VARCHAR(100) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Fax VARCHAR(100) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Email VARCHAR(100) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Web VARCHAR(100) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details1 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details2 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details3 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details4 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details5 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details6 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details7 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details8 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details9 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details10 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details11 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS Details12 VARCHAR(120) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS ModifiedBy VARCHAR(100) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS ModifiedOn DATETIME NULL;

INSERT IGNORE INTO App_Geographical (GeographicalId, GeographicalLevel, GeographicalName) VALUES
  (1, 6, 'Mumbai'), (2, 6, 'Pune'), (3, 6, 'Bengaluru'), (4, 6, 'Chennai');

INSERT IGNORE INTO App_ProjectSearch (SearchCode, SearchQuery, SearchColumns, SearchDelete) VALUES
  ('CompanyMaster', 'App_Company_Search#CompanyLevel|1|TinyInt|0|I',
   'Id@0@L,Total@0@L,Name@40@L,Code@20@L,Belongs To@30@L',
   'App_Company_Delete#RecordIds|@Col1|NVarChar|4000|I,CompanyLevel|1|TinyInt|0|I,UserName|sssLoginName|NVarChar|100|I'),
  ('BranchMaster', 'App_Company_Search#CompanyLevel|3|TinyInt|0|I',
   'Id@0@L,Total@0@L,Name@40@L,Code@20@L,Belongs To@30@L',
   'App_Company_Delete#RecordIds|@Col1|NVarChar|4000|I,CompanyLevel|3|TinyInt|0|I,UserName|sssLoginName|NVarChar|100|I'),
  ('UnitMaster', 'App_UnitMaster_Search', 'Id@0@L,Total@0@L,Unit@40@L,Alias@30@L,Details@28@L',
   'App_UnitMaster_Delete#RecordIds|@Col1|NVarChar|4000|I,UserName|sssLoginName|NVarChar|100|I'),
  ('UserGroup', 'App_UserGroup_Search', 'Id@0@L,Total@0@L,User Group@40@L,Details@40@L,Status@18@C',
   'App_UserGroup_Delete#RecordIds|@Col1|NVarChar|4000|I,UserName|sssLoginName|NVarChar|100|I'),
  ('UserMaster', 'App_Users_Search', 'Id@0@L,Total@0@L,User Name@30@L,User Group@30@L,Belongs To@28@L,Status@10@C',
   'App_Users_Delete#RecordIds|@Col1|NVarChar|4000|I,UserName|sssLoginName|NVarChar|100|I'),
  ('Currency', 'App_Currency_Search', 'Id@0@L,Total@0@L,Code@20@L,Currency@40@L,Value@18@R,Status@20@C',
   'App_Currency_Delete#RecordIds|@Col1|NVarChar|4000|I,UserName|sssLoginName|NVarChar|100|I');

DELIMITER $$

DROP PROCEDURE IF EXISTS App_ProjectSearch_List$$
CREATE PROCEDURE App_ProjectSearch_List(SearchCode VARCHAR(50))
  SELECT s.SearchCode, s.SearchQuery, s.SearchColumns, s.SearchDelete
  FROM App_ProjectSearch s WHERE s.SearchCode = SearchCode$$

-- ucToolBar asks on every load for the reports of its page (none are kept apart from the pages).
DROP PROCEDURE IF EXISTS App_Reports_Populate$$
CREATE PROCEDURE App_Reports_Populate(MenuPageName VARCHAR(100))
  SELECT m.MenuCode AS ReportId, m.MenuName AS ReportName, m.MenuPageName
  FROM App_ProjectMenu m WHERE m.MenuPageName = CONCAT(MenuPageName, 'PdfReport')$$

DROP PROCEDURE IF EXISTS App_Geographical_Populate$$
CREATE PROCEDURE App_Geographical_Populate(GeographicalLevel TINYINT)
  SELECT g.GeographicalId, g.GeographicalName FROM App_Geographical g
  WHERE IFNULL(GeographicalLevel, 0) = 0 OR g.GeographicalLevel = GeographicalLevel
  ORDER BY g.GeographicalName$$

-- The levels a record of CompanyLevel may belong to: the levels above it (1 company, 2 business
-- unit, 3 branch; a level missing above stands for itself).
DROP PROCEDURE IF EXISTS App_Company_Populate$$
CREATE PROCEDURE App_Company_Populate(CompanyLevel TINYINT)
  SELECT c.BranchId AS CompanyId, c.CompanyName AS CompanyGroup FROM App_Company c
  WHERE c.RecordStatus = 0 AND (IFNULL(CompanyLevel, 0) = 0 OR c.CompanyLevel < CompanyLevel)
  ORDER BY c.CompanyLevel, c.CompanyName$$

DROP PROCEDURE IF EXISTS App_Company_Manage$$
CREATE PROCEDURE App_Company_Manage(hdnRecordKeyId BIGINT, GroupId BIGINT, CompanyLevel TINYINT,
  CompanyName VARCHAR(100), CompanyCode VARCHAR(20), CompanyAddress VARCHAR(255), GeographicalId BIGINT,
  Pincode VARCHAR(25), Telephone VARCHAR(100), Fax VARCHAR(100), Email VARCHAR(100), Web VARCHAR(100),
  Details1 VARCHAR(120), Details2 VARCHAR(120), Details3 VARCHAR(120), Details4 VARCHAR(120),
  Details5 VARCHAR(120), Details6 VARCHAR(120), Details7 VARCHAR(120), Details8 VARCHAR(120),
  Details9 VARCHAR(120), Details10 VARCHAR(120), Details11 VARCHAR(120), Details12 VARCHAR(120),
  RecordStatus TINYINT, LoginName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
proc: BEGIN
  SET ReturnId = 0;
  IF IFNULL(TRIM(CompanyName), '') = '' THEN
    SET ReturnMessage = 'PLEASE ENTER NAME'; LEAVE proc;
  END IF;
  IF EXISTS (SELECT 1 FROM App_Company c WHERE c.CompanyName = CompanyName AND c.CompanyLevel = CompanyLevel
             AND c.BranchId <> IFNULL(hdnRecordKeyId, 0)) THEN
    SET ReturnMessage = 'NAME ALREADY EXISTS'; LEAVE proc;
  END IF;
  IF IFNULL(hdnRecordKeyId, 0) = 0 THEN
    INSERT INTO App_Company (CompanyLevel, GroupId, CompanyCode, CompanyName, CompanyAddress, GeographicalId,
      Pincode, Telephone, Fax, Email, Web, Details1, Details2, Details3, Details4, Details5, Details6, Details7,
      Details8, Details9, Details10, Details11, Details12, RecordStatus, ModifiedBy, ModifiedOn)
    VALUES (CompanyLevel, IFNULL(GroupId, 0), IFNULL(CompanyCode, ''), CompanyName, IFNULL(CompanyAddress, ''),
      IFNULL(GeographicalId, 0), IFNULL(Pincode, ''), IFNULL(Telephone, ''), IFNULL(Fax, ''), IFNULL(Email, ''),
      IFNULL(Web, ''), IFNULL(Details1, ''), IFNULL(Details2, ''), IFNULL(Details3, ''), IFNULL(Details4, ''),
      IFNULL(Details5, ''), IFNULL(Details6, ''), IFNULL(Details7, ''), IFNULL(Details8, ''), IFNULL(Details9, ''),
      IFNULL(Details10, ''), IFNULL(Details11, ''), IFNULL(Details12, ''), IFNULL(RecordStatus, 0), IFNULL(LoginName, ''), NOW());
    SET ReturnId = LAST_INSERT_ID(), ReturnMessage = 'RECORD ADDED SUCCESSFULLY';
  ELSE
    UPDATE App_Company c SET c.GroupId = IFNULL(GroupId, 0), c.CompanyCode = IFNULL(CompanyCode, ''),
      c.CompanyName = CompanyName, c.CompanyAddress = IFNULL(CompanyAddress, ''), c.GeographicalId = IFNULL(GeographicalId, 0),
      c.Pincode = IFNULL(Pincode, ''), c.Telephone = IFNULL(Telephone, ''), c.Fax = IFNULL(Fax, ''), c.Email = IFNULL(Email, ''),
      c.Web = IFNULL(Web, ''), c.Details1 = IFNULL(Details1, ''), c.Details2 = IFNULL(Details2, ''), c.Details3 = IFNULL(Details3, ''),
      c.Details4 = IFNULL(Details4, ''), c.Details5 = IFNULL(Details5, ''), c.Details6 = IFNULL(Details6, ''),
      c.Details7 = IFNULL(Details7, ''), c.Details8 = IFNULL(Details8, ''), c.Details9 = IFNULL(Details9, ''),
      c.Details10 = IFNULL(Details10, ''), c.Details11 = IFNULL(Details11, ''), c.Details12 = IFNULL(Details12, ''),
      c.RecordStatus = IFNULL(RecordStatus, 0), c.ModifiedBy = IFNULL(LoginName, ''), c.ModifiedOn = NOW()
    WHERE c.BranchId = hdnRecordKeyId;
    SET ReturnId = hdnRecordKeyId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
  END IF;
END$$

DROP PROCEDURE IF EXISTS App_Company_List$$
CREATE PROCEDURE App_Company_List(RecordKeyId BIGINT, CompanyLevel TINYINT)
  SELECT c.*, c.BranchId AS CompanyId,
         CONCAT(IFNULL(c.ModifiedBy, ''), ' ', IFNULL(DATE_FORMAT(c.ModifiedOn, '%d-%m-%Y %H:%i'), '')) AS LastModifed
  FROM App_Company c
  WHERE (IFNULL(RecordKeyId, 0) = 0 OR c.BranchId = RecordKeyId)
    AND (IFNULL(CompanyLevel, 0) = 0 OR c.CompanyLevel = CompanyLevel)$$

DROP PROCEDURE IF EXISTS App_Company_Search$$
CREATE PROCEDURE App_Company_Search(PageIndex INT, PageSize INT, SearchText VARCHAR(50), CompanyLevel TINYINT)
BEGIN
  DECLARE v_Skip INT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * IFNULL(PageSize, 10);
  DECLARE v_Take INT DEFAULT IFNULL(PageSize, 10);
  SELECT c.BranchId, COUNT(*) OVER () AS TotalRecords, c.CompanyName, c.CompanyCode, IFNULL(g.CompanyName, '') AS GroupName
  FROM App_Company c LEFT JOIN App_Company g ON g.BranchId = c.GroupId
  WHERE c.CompanyLevel = CompanyLevel AND (IFNULL(SearchText, '') = '' OR c.CompanyName LIKE CONCAT('%', SearchText, '%')
        OR c.CompanyCode LIKE CONCAT('%', SearchText, '%'))
  ORDER BY c.CompanyName LIMIT v_Skip, v_Take;
END$$

DROP PROCEDURE IF EXISTS App_Company_Delete$$
CREATE PROCEDURE App_Company_Delete(RecordIds VARCHAR(4000), CompanyLevel TINYINT, UserName VARCHAR(100),
  OUT ReturnMessage VARCHAR(500))
BEGIN
  DELETE c FROM App_Company c
  WHERE FIND_IN_SET(c.BranchId, REPLACE(RecordIds, '@', ',')) AND c.CompanyLevel = CompanyLevel
    AND c.BranchId NOT IN (SELECT p.GroupId FROM (SELECT DISTINCT k.GroupId FROM App_Company k WHERE k.BranchId <> k.GroupId) p)
    AND NOT EXISTS (SELECT 1 FROM App_UserMaster u WHERE u.CompanyId = c.BranchId);
  SET ReturnMessage = CONCAT(ROW_COUNT(), ' RECORD(S) DELETED SUCCESSFULLY');
END$$

DROP PROCEDURE IF EXISTS App_UnitMaster_Manage$$
CREATE PROCEDURE App_UnitMaster_Manage(hdnRecordKeyId BIGINT, UnitName VARCHAR(100), UnitNameAlias VARCHAR(100),
  UnitDetails VARCHAR(255), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
proc: BEGIN
  SET ReturnId = 0;
  IF IFNULL(TRIM(UnitName), '') = '' THEN
    SET ReturnMessage = 'PLEASE ENTER UNIT NAME'; LEAVE proc;
  END IF;
  IF EXISTS (SELECT 1 FROM App_UnitMaster u WHERE u.UnitName = UnitName AND u.UnitId <> IFNULL(hdnRecordKeyId, 0)) THEN
    SET ReturnMessage = 'UNIT NAME ALREADY EXISTS'; LEAVE proc;
  END IF;
  IF IFNULL(hdnRecordKeyId, 0) = 0 THEN
    INSERT INTO App_UnitMaster (UnitName, UnitNameAlias, UnitDetails, ModifiedBy, ModifiedOn)
      VALUES (UnitName, IFNULL(UnitNameAlias, ''), IFNULL(UnitDetails, ''), IFNULL(UserName, ''), NOW());
    SET ReturnId = LAST_INSERT_ID(), ReturnMessage = 'RECORD ADDED SUCCESSFULLY';
  ELSE
    UPDATE App_UnitMaster u SET u.UnitName = UnitName, u.UnitNameAlias = IFNULL(UnitNameAlias, ''),
      u.UnitDetails = IFNULL(UnitDetails, ''), u.ModifiedBy = IFNULL(UserName, ''), u.ModifiedOn = NOW()
    WHERE u.UnitId = hdnRecordKeyId;
    SET ReturnId = hdnRecordKeyId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
  END IF;
END$$

DROP PROCEDURE IF EXISTS App_UnitMaster_List$$
CREATE PROCEDURE App_UnitMaster_List(RecordKeyId BIGINT)
  SELECT u.UnitId, u.UnitName, u.UnitNameAlias, u.UnitDetails,
         CONCAT(u.ModifiedBy, ' ', DATE_FORMAT(u.ModifiedOn, '%d-%m-%Y %H:%i')) AS LastModifed
  FROM App_UnitMaster u WHERE u.UnitId = RecordKeyId$$

DROP PROCEDURE IF EXISTS App_UnitMaster_Search$$
CREATE PROCEDURE App_UnitMaster_Search(PageIndex INT, PageSize INT, SearchText VARCHAR(50))
BEGIN
  DECLARE v_Skip INT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * IFNULL(PageSize, 10);
  DECLARE v_Take INT DEFAULT IFNULL(PageSize, 10);
  SELECT u.UnitId, COUNT(*) OVER () AS TotalRecords, u.UnitName, u.UnitNameAlias, u.UnitDetails
  FROM App_UnitMaster u
  WHERE IFNULL(SearchText, '') = '' OR u.UnitName LIKE CONCAT('%', SearchText, '%') OR u.UnitNameAlias LIKE CONCAT('%', SearchText, '%')
  ORDER BY u.UnitName LIMIT v_Skip, v_Take;
END$$

DROP PROCEDURE IF EXISTS App_UnitMaster_Delete$$
CREATE PROCEDURE App_UnitMaster_Delete(RecordIds VARCHAR(4000), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(500))
BEGIN
  DELETE u FROM App_UnitMaster u WHERE FIND_IN_SET(u.UnitId, REPLACE(RecordIds, '@', ','));
  SET ReturnMessage = CONCAT(ROW_COUNT(), ' RECORD(S) DELETED SUCCESSFULLY');
END$$

-- A user group: hdnEditRecordId is the group shown (0 for a new one); the page sends the branch
-- as UserGroupId (the group's company).
DROP PROCEDURE IF EXISTS App_UserGroup_Manage$$
CREATE PROCEDURE App_UserGroup_Manage(hdnRecordKeyId BIGINT, UserGroupId BIGINT, UserGroupName VARCHAR(100),
  UserGroupDetails VARCHAR(255), RecordStatus TINYINT, Mode VARCHAR(10), hdnEditRecordId BIGINT, UserName VARCHAR(100),
  OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
proc: BEGIN
  SET ReturnId = 0;
  IF IFNULL(TRIM(UserGroupName), '') = '' THEN
    SET ReturnMessage = 'PLEASE ENTER USER GROUP NAME'; LEAVE proc;
  END IF;
  IF EXISTS (SELECT 1 FROM App_UserGroup g WHERE g.UserGroupName = UserGroupName AND g.UserGroupId <> IFNULL(hdnRecordKeyId, 0)) THEN
    SET ReturnMessage = 'USER GROUP NAME ALREADY EXISTS'; LEAVE proc;
  END IF;
  IF IFNULL(hdnRecordKeyId, 0) = 0 THEN
    INSERT INTO App_UserGroup (CompanyId, UserGroupName, UserGroupDetails, RecordStatus)
      VALUES (IFNULL(UserGroupId, 1), UserGroupName, IFNULL(UserGroupDetails, ''), IFNULL(RecordStatus, 0));
    SET ReturnId = LAST_INSERT_ID(), ReturnMessage = 'RECORD ADDED SUCCESSFULLY';
  ELSE
    UPDATE App_UserGroup g SET g.UserGroupName = UserGroupName, g.UserGroupDetails = IFNULL(UserGroupDetails, ''),
      g.RecordStatus = IFNULL(RecordStatus, 0)
    WHERE g.UserGroupId = hdnRecordKeyId;
    SET ReturnId = hdnRecordKeyId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
  END IF;
END$$

DROP PROCEDURE IF EXISTS App_UserGroupAccess_Manage$$
CREATE PROCEDURE App_UserGroupAccess_Manage(AccessId BIGINT, CompanyId BIGINT, UserGroupId BIGINT, MenuCode VARCHAR(6),
  MenuName VARCHAR(100), ViewAccess TINYINT, AddAccess TINYINT, EditAccess TINYINT, SaveAccess TINYINT,
  DeleteAccess TINYINT, PrintAccess TINYINT, UserGroupName VARCHAR(100), UserName VARCHAR(100),
  OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
BEGIN
  INSERT INTO App_UserGroupAccess (CompanyId, UserGroupId, MenuCode, ViewAccess, AddAccess, EditAccess, SaveAccess, DeleteAccess, PrintAccess)
    VALUES (IFNULL(CompanyId, 1), UserGroupId, MenuCode, IFNULL(ViewAccess, 0), IFNULL(AddAccess, 0), IFNULL(EditAccess, 0),
            IFNULL(SaveAccess, 0), IFNULL(DeleteAccess, 0), IFNULL(PrintAccess, 0))
    ON DUPLICATE KEY UPDATE ViewAccess = VALUES(ViewAccess), AddAccess = VALUES(AddAccess), EditAccess = VALUES(EditAccess),
      SaveAccess = VALUES(SaveAccess), DeleteAccess = VALUES(DeleteAccess), PrintAccess = VALUES(PrintAccess);
  SELECT a.AccessId INTO ReturnId FROM App_UserGroupAccess a WHERE a.UserGroupId = UserGroupId AND a.MenuCode = MenuCode;
  SET ReturnMessage = 'RECORDS ADDED / UPDATED SUCCESSFULLY';
END$$

DROP PROCEDURE IF EXISTS App_UserGroup_List$$
CREATE PROCEDURE App_UserGroup_List(RecordKeyId BIGINT)
  SELECT g.UserGroupId, g.UserGroupName, g.UserGroupDetails, g.RecordStatus, '' AS LastModifed
  FROM App_UserGroup g WHERE g.UserGroupId = RecordKeyId$$

-- Every menu entry with the group's rights on it (0 where none are stored yet).
DROP PROCEDURE IF EXISTS App_UserGroupAccess_ListData$$
CREATE PROCEDURE App_UserGroupAccess_ListData(UserGroupId BIGINT)
  SELECT g.UserGroupId, g.UserGroupName, IFNULL(a.AccessId, 0) AS AccessId, m.MenuCode, m.MenuGroup, m.MenuName, m.MenuLevel,
         m.MenuLevelType, m.MenuType, IFNULL(a.ViewAccess, 0) AS ViewAccess, IFNULL(a.AddAccess, 0) AS AddAccess,
         IFNULL(a.EditAccess, 0) AS EditAccess, IFNULL(a.SaveAccess, 0) AS SaveAccess,
         IFNULL(a.DeleteAccess, 0) AS DeleteAccess, IFNULL(a.PrintAccess, 0) AS PrintAccess
  FROM App_UserGroup g CROSS JOIN App_ProjectMenu m
  LEFT JOIN App_UserGroupAccess a ON a.UserGroupId = g.UserGroupId AND a.MenuCode = m.MenuCode
  WHERE g.UserGroupId = UserGroupId AND m.MenuLock = 0
  ORDER BY m.MenuOrder$$

-- The search grid's and the PDF's list: SelectedRecord, a comma list of ids, narrows it.
DROP PROCEDURE IF EXISTS App_UserGroup_Search$$
CREATE PROCEDURE App_UserGroup_Search(PageIndex INT, PageSize BIGINT, SearchText VARCHAR(50), SelectedRecord VARCHAR(4000))
BEGIN
  DECLARE v_Skip INT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * IFNULL(PageSize, 10);
  DECLARE v_Take INT DEFAULT GREATEST(IFNULL(PageSize, 10), 1);
  SELECT g.UserGroupId, COUNT(*) OVER () AS TotalRecords, g.UserGroupName, g.UserGroupDetails,
         CASE g.RecordStatus WHEN 0 THEN 'Active' ELSE 'Inactive' END AS Status
  FROM App_UserGroup g
  WHERE (IFNULL(SearchText, '') = '' OR g.UserGroupName LIKE CONCAT('%', SearchText, '%'))
    AND (IFNULL(SelectedRecord, '') = '' OR FIND_IN_SET(g.UserGroupId, SelectedRecord))
  ORDER BY g.UserGroupName LIMIT v_Skip, v_Take;
END$$

DROP PROCEDURE IF EXISTS App_UserGroup_Delete$$
CREATE PROCEDURE App_UserGroup_Delete(RecordIds VARCHAR(4000), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(500))
BEGIN
  DELETE g FROM App_UserGroup g
  WHERE FIND_IN_SET(g.UserGroupId, REPLACE(RecordIds, '@', ',')) AND g.UserGroupName <> 'Administrator'
    AND NOT EXISTS (SELECT 1 FROM App_UserMaster u WHERE u.UserGroupId = g.UserGroupId);
  SET ReturnMessage = CONCAT(ROW_COUNT(), ' RECORD(S) DELETED SUCCESSFULLY');
  DELETE a FROM App_UserGroupAccess a WHERE NOT EXISTS (SELECT 1 FROM App_UserGroup g WHERE g.UserGroupId = a.UserGroupId);
END$$

DROP PROCEDURE IF EXISTS App_UserGroup_Populate$$
CREATE PROCEDURE App_UserGroup_Populate(RecordStatus TINYINT)
  SELECT g.UserGroupId, g.UserGroupName FROM App_UserGroup g
  WHERE RecordStatus IS NULL OR g.RecordStatus = RecordStatus ORDER BY g.UserGroupName$$

-- A user: LoginName and LoginPassword arrive encrypted, txtLoginName in plain text.
DROP PROCEDURE IF EXISTS App_Users_Manage$$
CREATE PROCEDURE App_Users_Manage(hdnRecordKeyId BIGINT, UserGroupId BIGINT, CompanyId BIGINT,
  AccessibleCompanyId VARCHAR(300), LoginUserName VARCHAR(100), txtLoginName VARCHAR(100), LoginName VARCHAR(100),
  LoginPassword VARCHAR(100), PasswordFrequency SMALLINT, RecordStatus TINYINT, UserName VARCHAR(100),
  OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
proc: BEGIN
  SET ReturnId = 0;
  IF IFNULL(TRIM(LoginUserName), '') = '' OR IFNULL(TRIM(txtLoginName), '') = '' THEN
    SET ReturnMessage = 'PLEASE ENTER USER NAME AND LOGIN NAME'; LEAVE proc;
  END IF;
  IF EXISTS (SELECT 1 FROM App_UserMaster u WHERE u.LoginName = LoginName AND u.UserId <> IFNULL(hdnRecordKeyId, 0)) THEN
    SET ReturnMessage = 'LOGIN NAME ALREADY EXISTS'; LEAVE proc;
  END IF;
  IF IFNULL(hdnRecordKeyId, 0) = 0 THEN
    INSERT INTO App_UserMaster (CompanyId, UserGroupId, UserName, LoginName, LoginPassword, PasswordFrequency,
      AccessibleCompanyId, RecordStatus, LastPasswordChange)
    VALUES (CompanyId, UserGroupId, LoginUserName, LoginName, LoginPassword, IFNULL(PasswordFrequency, 0),
      IFNULL(AccessibleCompanyId, ''), IFNULL(RecordStatus, 0), NOW());
    SET ReturnId = LAST_INSERT_ID(), ReturnMessage = 'RECORD ADDED SUCCESSFULLY';
  ELSE
    UPDATE App_UserMaster u SET u.CompanyId = CompanyId, u.UserGroupId = UserGroupId, u.UserName = LoginUserName,
      u.LoginName = LoginName, u.LoginPassword = LoginPassword, u.AccessibleCompanyId = IFNULL(AccessibleCompanyId, ''),
      u.RecordStatus = IFNULL(RecordStatus, 0), u.UserLockCount = 0
    WHERE u.UserId = hdnRecordKeyId;
    SET ReturnId = hdnRecordKeyId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
  END IF;
END$$

DROP PROCEDURE IF EXISTS App_Users_List$$
CREATE PROCEDURE App_Users_List(RecordKeyId BIGINT)
  SELECT u.UserId, u.UserName, u.LoginName, u.LoginPassword, u.CompanyId, u.UserGroupId, u.PasswordFrequency,
         u.RecordStatus, u.AccessibleCompanyId, '' AS LastModifed
  FROM App_UserMaster u WHERE u.UserId = RecordKeyId$$

-- The search grid's list and the user list PDF's: each user's communication group (level 2) and department
-- (a level 3 branch) come after Status, past the grid's columns.
DROP PROCEDURE IF EXISTS App_Users_Search$$
CREATE PROCEDURE App_Users_Search(PageIndex INT, PageSize BIGINT, SearchText VARCHAR(50), SelectedRecord VARCHAR(4000))
BEGIN
  DECLARE v_Skip INT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * IFNULL(PageSize, 10);
  DECLARE v_Take INT DEFAULT GREATEST(IFNULL(PageSize, 10), 1);
  SELECT u.UserId, COUNT(*) OVER () AS TotalRecords, u.UserName, IFNULL(g.UserGroupName, '') AS UserGroupName,
         IFNULL(c.CompanyName, '') AS CompanyName,
         CASE u.RecordStatus WHEN 0 THEN 'Active' WHEN 1 THEN 'Inactive' ELSE 'Locked' END AS Status,
         IFNULL(b.CompanyName, '') AS `Comm. Group`, IF(c.CompanyLevel = 3, c.CompanyName, '') AS `Department Name`
  FROM App_UserMaster u LEFT JOIN App_UserGroup g ON g.UserGroupId = u.UserGroupId
  LEFT JOIN App_Company c ON c.BranchId = u.CompanyId
  LEFT JOIN App_Company b ON b.BranchId = IF(c.CompanyLevel = 3, c.GroupId, c.BranchId) AND b.CompanyLevel = 2
  WHERE (IFNULL(SearchText, '') = '' OR u.UserName LIKE CONCAT('%', SearchText, '%') OR g.UserGroupName LIKE CONCAT('%', SearchText, '%'))
    AND (IFNULL(SelectedRecord, '') = '' OR FIND_IN_SET(u.UserId, SelectedRecord))
  ORDER BY u.UserName LIMIT v_Skip, v_Take;
END$$

DROP PROCEDURE IF EXISTS App_Users_Rpt$$
CREATE PROCEDURE App_Users_Rpt(PageIndex INT, PageSize BIGINT, SearchText VARCHAR(50), SelectedRecord VARCHAR(4000))
  CALL App_Users_Search(PageIndex, PageSize, SearchText, SelectedRecord)$$

DROP PROCEDURE IF EXISTS App_Users_Delete$$
CREATE PROCEDURE App_Users_Delete(RecordIds VARCHAR(4000), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(500))
BEGIN
  DELETE u FROM App_UserMaster u WHERE FIND_IN_SET(u.UserId, REPLACE(RecordIds, '@', ',')) AND u.UserId <> 1;
  SET ReturnMessage = CONCAT(ROW_COUNT(), ' RECORD(S) DELETED SUCCESSFULLY');
END$$

DROP PROCEDURE IF EXISTS App_Currency_Manage$$
CREATE PROCEDURE App_Currency_Manage(hdnRecordKeyId BIGINT, CurrencyCode VARCHAR(10), CurrencyName VARCHAR(50),
  CurrencySub VARCHAR(50), CurrencyValue DOUBLE, ConversionFactor VARCHAR(2), BaseCurrency TINYINT, RecordStatus TINYINT,
  UserName VARCHAR(100), OUT ReturnMessage VARCHAR(255), OUT ReturnId BIGINT)
proc: BEGIN
  SET ReturnId = 0;
  IF IFNULL(TRIM(CurrencyCode), '') = '' OR IFNULL(TRIM(CurrencyName), '') = '' THEN
    SET ReturnMessage = 'PLEASE ENTER CURRENCY CODE AND NAME'; LEAVE proc;
  END IF;
  IF EXISTS (SELECT 1 FROM App_Currency c WHERE c.CurrencyCode = CurrencyCode AND c.CurrencyId <> IFNULL(hdnRecordKeyId, 0)) THEN
    SET ReturnMessage = 'CURRENCY CODE ALREADY EXISTS'; LEAVE proc;
  END IF;
  IF IFNULL(hdnRecordKeyId, 0) = 0 THEN
    INSERT INTO App_Currency (CurrencyCode, CurrencyName, CurrencySub, CurrencyValue, ConversionFactor, BaseCurrency,
      RecordStatus, ModifiedBy, ModifiedOn)
    VALUES (CurrencyCode, CurrencyName, IFNULL(CurrencySub, ''), IFNULL(CurrencyValue, 1), IFNULL(ConversionFactor, ''),
      IFNULL(BaseCurrency, 0), IFNULL(RecordStatus, 0), IFNULL(UserName, ''), NOW());
    SET ReturnId = LAST_INSERT_ID(), ReturnMessage = 'RECORD ADDED SUCCESSFULLY';
  ELSE
    UPDATE App_Currency c SET c.CurrencyCode = CurrencyCode, c.CurrencyName = CurrencyName, c.CurrencySub = IFNULL(CurrencySub, ''),
      c.CurrencyValue = IFNULL(CurrencyValue, 1), c.ConversionFactor = IFNULL(ConversionFactor, ''),
      c.BaseCurrency = IFNULL(BaseCurrency, 0), c.RecordStatus = IFNULL(RecordStatus, 0),
      c.ModifiedBy = IFNULL(UserName, ''), c.ModifiedOn = NOW()
    WHERE c.CurrencyId = hdnRecordKeyId;
    SET ReturnId = hdnRecordKeyId, ReturnMessage = 'RECORD UPDATED SUCCESSFULLY';
  END IF;
END$$

DROP PROCEDURE IF EXISTS App_Currency_List$$
CREATE PROCEDURE App_Currency_List(RecordKeyId BIGINT)
  SELECT c.CurrencyId, c.CurrencyCode, c.CurrencyName, c.CurrencySub, c.CurrencyValue, c.ConversionFactor, c.BaseCurrency,
         c.RecordStatus, CONCAT(c.ModifiedBy, ' ', DATE_FORMAT(c.ModifiedOn, '%d-%m-%Y %H:%i')) AS LastModifed
  FROM App_Currency c WHERE c.CurrencyId = RecordKeyId$$

DROP PROCEDURE IF EXISTS App_Currency_Search$$
CREATE PROCEDURE App_Currency_Search(PageIndex INT, PageSize INT, SearchText VARCHAR(50))
BEGIN
  DECLARE v_Skip INT DEFAULT (GREATEST(IFNULL(PageIndex, 1), 1) - 1) * IFNULL(PageSize, 10);
  DECLARE v_Take INT DEFAULT IFNULL(PageSize, 10);
  SELECT c.CurrencyId, COUNT(*) OVER () AS TotalRecords, c.CurrencyCode, c.CurrencyName, c.CurrencyValue,
         CASE c.RecordStatus WHEN 0 THEN 'Active' ELSE 'Inactive' END AS Status
  FROM App_Currency c
  WHERE IFNULL(SearchText, '') = '' OR c.CurrencyCode LIKE CONCAT('%', SearchText, '%') OR c.CurrencyName LIKE CONCAT('%', SearchText, '%')
  ORDER BY c.CurrencyCode LIMIT v_Skip, v_Take;
END$$

DROP PROCEDURE IF EXISTS App_Currency_Delete$$
CREATE PROCEDURE App_Currency_Delete(RecordIds VARCHAR(4000), UserName VARCHAR(100), OUT ReturnMessage VARCHAR(500))
BEGIN
  DELETE c FROM App_Currency c WHERE FIND_IN_SET(c.CurrencyId, REPLACE(RecordIds, '@', ','));
  SET ReturnMessage = CONCAT(ROW_COUNT(), ' RECORD(S) DELETED SUCCESSFULLY');
END$$

DELIMITER ;
