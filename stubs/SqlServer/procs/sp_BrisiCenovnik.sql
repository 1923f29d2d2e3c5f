-- Stand-in for SQL Server: procedure sp_BrisiCenovnik, a client's price list (@Sifra_art NULL) or
-- one article of it; @Greska 0 is success (BazaCenovnik.DodBrs).
DELETE FROM Cenovnik WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_art IS NULL OR Sifra_Art = @Sifra_art);
SELECT 0 AS Greska;
