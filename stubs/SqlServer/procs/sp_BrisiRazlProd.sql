-- Stand-in for SQL Server: procedure sp_BrisiRazlProd, drops a retail price-difference document's
-- items before they are written again (BazaRazlProd.DodBrs); @Greska 0 = done.
DELETE FROM RazlProd WHERE Sifra_oe = @Sifra_oe AND Broj_RazlProd = @Broj_RazlProd;
SELECT 0 AS Greska;
