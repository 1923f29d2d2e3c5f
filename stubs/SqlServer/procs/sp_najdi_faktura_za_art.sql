-- Stand-in for SQL Server: procedure sp_najdi_faktura_za_art @Sifra_Art, @Sifra_Oe OUTPUT, @Sifra_Dok
-- OUTPUT, @Broj_Dok OUTPUT (UnvForsSer; a-analvoz's vehicle row, "print the invoice"): the latest
-- invoice (a document for the client, Sifra_Za 1, going out) holding the article; none, no row.
-- @KontrSer (the serial number) goes only to sp_najdi_faktura_za_art_ser (Konfig MatDokSoSerBr D).
SELECT d.Sifra_oe AS Sifra_Oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
WHERE s.Sifra_Art = @Sifra_Art AND d.Sifra_Za = '1' AND d.VlIzl = 'I'
ORDER BY d.Datum_dok DESC, d.DokrID DESC
LIMIT 1;
