-- Stand-in for SQL Server: procedure sp_SistemskoVreme @SysVreme OUTPUT.
-- The server's current date and time.
SELECT strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime') AS SysVreme;
