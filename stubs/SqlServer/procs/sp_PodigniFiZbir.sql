-- Stand-in for SQL Server: procedure sp_PodigniFiZbir @FiId: the rows the sum rows of a financial table add
-- (a-fitab).
SELECT * FROM FiZbir WHERE FiID = @FiId ORDER BY RbrFi, rowid;
