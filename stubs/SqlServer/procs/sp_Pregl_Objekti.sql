-- Stand-in for SQL Server: procedure sp_Pregl_Objekti (a-kobjekt, MaskKObj's button of the object's page,
-- IzvMatic.PregKObjStrana, in the viewer): the card of each trading object (KObj) of client @Sifra_Kup
-- (all clients without it), object @Sifra_Obj or all of them: names, address, city, contacts, the
-- salesmen (Patnici), client type, region, division 1 (KDrugo1), level, points of sale, visits and
-- whether it is active, beside the client's name and tax number (Komint).
SELECT o.Sifra_Kup, COALESCE(k.ImeKup, '') AS ImeKup, COALESCE(k.Danocen, '') AS Danocen, o.Sifra_Obj, o.ImeObj,
       COALESCE(o.ImeObj2, '') AS ImeObj2, COALESCE(o.Adresa, '') AS Adresa, COALESCE(o.SMesto, '') AS SMesto,
       COALESCE(o.Posta, '') AS Posta, COALESCE(o.Telefon, '') AS Telefon, COALESCE(o.TelMobil, '') AS TelMobil,
       COALESCE(o.EMail, '') AS EMail, COALESCE(o.Kontakt, '') AS Kontakt, o.Sifra_pat, COALESCE(p.ImePat, '') AS ImePat,
       o.Sifra_pat2, COALESCE(o.TipKup, '') AS TipKup, COALESCE(o.Sifra_reg, '') AS Sifra_reg, o.KDrugo1,
       COALESCE(d1.Ime_1K, '') AS Ime_1K, COALESCE(o.Sifra_nivo, '') AS Sifra_nivo, o.BrProdMesta, o.BrAktProdMesta,
       o.BrPoseti, COALESCE(o.Zabeleska, '') AS Zabeleska, COALESCE(o.Aktiven, 'D') AS Aktiven
FROM KObj o
LEFT JOIN Komint k ON k.Sifra_Kup = o.Sifra_Kup
LEFT JOIN Patnici p ON p.Sifra_Pat = o.Sifra_pat
LEFT JOIN KDrugo1 d1 ON d1.Sifra_1K = o.KDrugo1
WHERE (@Sifra_Kup IS NULL OR o.Sifra_Kup = rtrim(@Sifra_Kup))
  AND (@Sifra_Obj IS NULL OR o.Sifra_Obj = CAST(@Sifra_Obj AS INTEGER))
ORDER BY o.Sifra_Kup, o.Sifra_Obj;
