-- The archive database (DataArchive.aspx, Database_Sync). stubs/db.sh loads every schema file into
-- ICDAS_3_0, ICDAS_3_0_Archive and ICDAS_3_0_History alike, so the archive holds the main
-- database's tables, procedures and seed rows. MariaDB's dialect; safe to load more than once.
USE ICDAS_3_0;

DELIMITER $$

-- Copies the rows of a table that meet the condition into the same table of the archive by
-- column name (the two may have gained their columns in another order), replacing rows of the same
-- key (MoveRows 0), or adds them and deletes them here (MoveRows 1), counting them in @Moved.
DROP PROCEDURE IF EXISTS Database_Sync_Table$$
CREATE PROCEDURE Database_Sync_Table(TableName VARCHAR(64), RowCondition VARCHAR(500), MoveRows TINYINT)
BEGIN
  DECLARE v_Columns TEXT;
  SELECT GROUP_CONCAT(CONCAT('`', k.COLUMN_NAME, '`') ORDER BY k.ORDINAL_POSITION) INTO v_Columns
  FROM information_schema.COLUMNS k WHERE k.TABLE_SCHEMA = DATABASE() AND k.TABLE_NAME = TableName;
  SET @Sync_Sql = CONCAT(IF(MoveRows = 1, 'INSERT', 'REPLACE'), ' INTO ICDAS_3_0_Archive.', TableName, ' (', v_Columns, ') SELECT ',
                         v_Columns, ' FROM ', TableName, ' WHERE ', RowCondition);
  PREPARE stmt FROM @Sync_Sql; EXECUTE stmt; DEALLOCATE PREPARE stmt;
  IF MoveRows = 1 THEN
    SET @Sync_Sql = CONCAT('DELETE FROM ', TableName, ' WHERE ', RowCondition);
    PREPARE stmt FROM @Sync_Sql; EXECUTE stmt; SET @Moved = @Moved + ROW_COUNT(); DEALLOCATE PREPARE stmt;
  END IF;
END$$

-- Moves a department's data-log and alarm-log rows up to LogDateTime into the archive, with what
-- the archive's pages read beside them as it is now: the application setup, the companies (report
-- notes, branch lists), the department's equipment and their parameters.
DROP PROCEDURE IF EXISTS Database_Sync$$
CREATE PROCEDURE Database_Sync(CompanyId BIGINT, LogDateTime DATETIME, Username VARCHAR(200),
  OUT ReturnMessage VARCHAR(200), OUT ReturnId BIGINT)
BEGIN
  SET @Sync_CompanyId = CompanyId, @Sync_LogDateTime = LogDateTime, @Moved = 0;
  CALL Database_Sync_Table('App_ApplicationSetup', 'TRUE', 0);
  CALL Database_Sync_Table('App_Company', 'TRUE', 0);
  CALL Database_Sync_Table('EquipmentMaster', 'BranchId = @Sync_CompanyId', 0);
  CALL Database_Sync_Table('EquipmentMasterParameter',
    'EquipmentMasterId IN (SELECT m.EquipmentMasterId FROM EquipmentMaster m WHERE m.BranchId = @Sync_CompanyId)', 0);
  CALL Database_Sync_Table('EquipmentMasterLog', 'LogDateTime <= @Sync_LogDateTime AND '
    'EquipmentMasterId IN (SELECT m.EquipmentMasterId FROM EquipmentMaster m WHERE m.BranchId = @Sync_CompanyId)', 1);
  CALL Database_Sync_Table('EquipmentMasterAlarmAuditTrail', 'AlarmLogDateTime <= @Sync_LogDateTime AND '
    'EquipmentMasterId IN (SELECT m.EquipmentMasterId FROM EquipmentMaster m WHERE m.BranchId = @Sync_CompanyId)', 1);
  SET ReturnId = @Moved, ReturnMessage = CONCAT(@Moved, ' RECORD(S) ARCHIVED SUCCESSFULLY');
END$$

DELIMITER ;

