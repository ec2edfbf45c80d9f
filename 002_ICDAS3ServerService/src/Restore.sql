-- Run on master before a restore request (clsPollEquipmentWrite.RestoreDB): makes [dbo].[Restore],
-- which restores a database from a backup file and reports the result as ReturnId (1 done) and
-- ReturnMsg in its second result set.
USE [master]
GO
IF OBJECT_ID(N'[dbo].[Restore]') IS NOT NULL DROP PROCEDURE [dbo].[Restore]
GO
CREATE PROCEDURE [dbo].[Restore]
    @DBName NVARCHAR(128),
    @BackupFile NVARCHAR(500),
    @ReturnId INT = 0,
    @ReturnMsg NVARCHAR(500) = ''
AS
BEGIN
    SELECT @DBName AS DatabaseName, @BackupFile AS BackupFile
    RESTORE DATABASE @DBName FROM DISK = @BackupFile WITH REPLACE
    SELECT 1 AS ReturnId, N'DATABASE RESTORED SUCCESSFULLY' AS ReturnMsg
END
GO
