-- Stand-in for SQL Server: procedure sp_PreglDokKratok @Sifra_OE, @Sifra_Dok (F12 on a-devfri's number:
-- the pick-list frmMatic "DOKUMENTI", whose SITE1SIF row names its columns as the orders' list does:
-- NarID, ImeKup, Sifra_nar, Broj_nar, Datum_nar): the unit's documents of that type, newest first,
-- as the document's ID, the client's name, type, number and date under those names.
SELECT d.DokrID AS NarID, COALESCE(k.ImeKup, '') AS ImeKup, d.Sifra_dok AS Sifra_nar, d.Broj_dok AS Broj_nar, date(d.Datum_dok) AS Datum_nar
FROM Dokr d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok
ORDER BY d.Datum_dok DESC, d.Broj_dok DESC;
