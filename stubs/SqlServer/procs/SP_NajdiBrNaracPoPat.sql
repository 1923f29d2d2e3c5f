-- Stand-in for SQL Server: procedure SP_NajdiBrNaracPoPat (a-nar_pat, MaskNarPat), the highest order
-- number the sales representative @sifra_pat has in unit @sifra_oe, order type @sifra_nar (0 when
-- none yet): @broj_nar; the screen proposes the next one in the rep's range (rep * 10000 + 1 ...).
SELECT COALESCE(MAX(Broj_nar), 0) AS broj_nar FROM Naracki
WHERE Sifra_oe = @sifra_oe AND Sifra_nar = @sifra_nar AND CAST(Sifra_Pat AS INT) = @sifra_pat;
