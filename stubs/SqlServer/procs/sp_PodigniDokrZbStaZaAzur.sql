-- Stand-in for SQL Server: procedure sp_PodigniDokrZbStaZaAzur @DokrZbID (obrKniz.NapraviGStav):
-- the documents a summary document gathers (DokrZbSta), in their order, with their unit, type
-- and number.
SELECT d.DokrID, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok
FROM DokrZb z JOIN DokrZbSta s ON s.Sifra_OE = z.Sifra_OE AND s.Sifra_Dok = z.Sifra_Dok AND s.Broj_Dok = z.Broj_Dok
JOIN Dokr d ON d.DokrID = s.DokrID
WHERE z.DokrZbID = @DokrZbID
ORDER BY s.Rbr;
