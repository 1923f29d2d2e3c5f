-- Stand-in for SQL Server: procedure sp_najdi_faktura_za_art_ser @Sifra_Art, @KontrSer, @Sifra_Oe OUTPUT,
-- @Sifra_Dok OUTPUT, @Broj_Dok OUTPUT (UnvForsSer with Konfig MatDokSoSerBr D; a-analvoz's vehicle
-- row, "print the vehicle's invoice"): the latest document going out that holds the article with
-- that serial (chassis) number (Stavr.KontrSer); none, no row.
SELECT d.Sifra_oe AS Sifra_Oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
WHERE s.Sifra_Art = @Sifra_Art AND COALESCE(s.KontrSer, '') = COALESCE(@KontrSer, '') AND d.VlIzl = 'I'
ORDER BY d.Datum_dok DESC, d.DokrID DESC
LIMIT 1;
