-- Stand-in for SQL Server: procedure sp_PreglMatDokKratok @Sifra_OE, @Koi_TipDok, @VlIzl, @Datum_Od,
-- @Datum_Do (the pick-list of documents to take items from: a-zprerab's and a-magstavr's "Prevzemi",
-- frmMatic "Dokr"): the unit's documents of that direction dated within the range, of the types
-- listed in @Koi_TipDok ("10, 20"; all when NULL), newest first: ID, client's name, type, number,
-- date, as SITE1SIF's DOKR row heads them.
SELECT d.DokrID, COALESCE(k.ImeKup, '') AS ImeKup, d.Sifra_dok, d.Broj_dok, date(d.Datum_dok) AS Datum_dok
FROM Dokr d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_oe = @Sifra_OE AND d.VlIzl = @VlIzl
  AND date(d.Datum_dok) >= date(@Datum_Od) AND date(d.Datum_dok) <= date(@Datum_Do)
  AND (@Koi_TipDok IS NULL OR ',' || replace(@Koi_TipDok, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
ORDER BY d.Datum_dok DESC, d.DokrID DESC;
