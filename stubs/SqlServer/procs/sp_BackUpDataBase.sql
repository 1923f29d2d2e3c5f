-- Stand-in for SQL Server: procedure sp_BackUpDataBase (a-backupbaza with Konfig backupponovo 'D',
-- ObrBackupBaza.NapraviBackUpPoNovo): a backup of the database into folder @BackupFolder (the server's
-- folder when not sent; backslashes as /), named <@databaseName>_FULL_<yyyyMMdd_HHmmss>.bak for a full
-- backup (@backupType 'F'; _DIFF_ or _LOG_ for 'D' or 'L'), as a copy of the stand-in's database.
VACUUM INTO replace(IFNULL(@BackupFolder, ''), '\', '/') || @databaseName
    || CASE @backupType WHEN 'D' THEN '_DIFF_' WHEN 'L' THEN '_LOG_' ELSE '_FULL_' END
    || strftime('%Y%m%d_%H%M%S', 'now', 'localtime') || '.bak';
