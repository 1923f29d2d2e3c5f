-- Stand-in for SQL Server: procedure sp_tlk_Truncate_Log @Baza (ObrTruncateLog, a-truncatelog):
-- empties the transaction log of the database, here SQLite's write-ahead log.
PRAGMA wal_checkpoint(TRUNCATE);
