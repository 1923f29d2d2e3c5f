-- Stand-in for SQL Server: procedure sp_KonfigPole @Pole, @Vred OUTPUT (ObrKonfigIzm,
-- a-konfigizm): the value of the program setting @Pole, a column of Konfig; NULL for a name
-- Konfig has no column for.
SELECT CASE WHEN EXISTS (SELECT 1 FROM pragma_table_info('Konfig') WHERE name = @Pole COLLATE NOCASE) THEN "{@Pole}" END AS Vred FROM Konfig LIMIT 1;
