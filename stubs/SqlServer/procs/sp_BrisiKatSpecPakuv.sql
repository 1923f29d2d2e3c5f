-- Stand-in for SQL Server: procedure sp_BrisiKatSpecPakuv, an article's packaging components
-- (before a change writes them again, and on delete); @Greska 0 is done.
DELETE FROM KatSpecPakuv WHERE Sifra_Art = @Sifra_art;
SELECT 0 AS Greska;
