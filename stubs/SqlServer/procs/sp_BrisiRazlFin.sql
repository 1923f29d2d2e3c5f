-- Stand-in for SQL Server: procedure sp_BrisiRazlFin, drops a financial-difference document's
-- items before they are written again (BazaFinRazl.DodBrs); @Greska 0 = done.
DELETE FROM RazlFin WHERE Sifra_oe = @Sifra_oe AND Broj_RazlFin = @Broj_RazlFin;
SELECT 0 AS Greska;
