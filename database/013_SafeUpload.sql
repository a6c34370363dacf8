-- 013_SafeUpload: "Backup erstellen" runs EXECUTE dbo.CreateSafeBackup @DBName, @BackupPath and adds the returned file to its list.
-- (tblCynerenClientActual, whose CynerenKunde fills the name, is in 003_cynerenbase.sql.)
IF OBJECT_ID(N'dbo.CreateSafeBackup') IS NOT NULL DROP PROCEDURE dbo.CreateSafeBackup
GO
CREATE PROCEDURE dbo.CreateSafeBackup
    @DBName nvarchar(128),
    @BackupPath nvarchar(500)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @File nvarchar(700) = @BackupPath + @DBName + N'_' + CONVERT(nvarchar(8), GETDATE(), 112) + N'.bak';
    BACKUP DATABASE @DBName TO DISK = @File WITH INIT;
    SELECT @File;
END
GO
