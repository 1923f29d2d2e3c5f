-- Stand-in for SQL Server: procedure sp_DajDokZaDokrVoZbirniCen, the items of the milk intake
-- receipts (type 88) up to @Datum_Do that are in no collective purchase note yet (DokrZbId empty),
-- of the suppliers @Sifra_Kup_Od to @Sifra_Kup_Do and collection point @KDrugo1 (NULL: any), by
-- supplier (a-obrzbpri, ObrZbPri; IzvPopis.DokZaZbirni): price, quantity and the fat measured that
-- day (Vrednost, MerenjaZaArt).
-- @Datum_Od goes only to sp_DajDokZaDokrVoZbirniSR (Konfig Drzava SR); @SamoPregl is always 'N'
-- (ObrZbPri); @Sifra_OE_CeniPlanski is sent only for a unit with planned prices (OrgEd
-- VleciPlanskaC D), which the stand-in's units do not keep: the receipts' own prices stand.
SELECT d.Sifra_Kup, s.Sifra_Art, d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, s.Cena, s.Kolic, s.MagCena,
    COALESCE((SELECT AVG(m.Vrednost) FROM MerenjaZaArt m WHERE m.Sifra_Kup = d.Sifra_Kup AND m.Sifra_Art = s.Sifra_Art
        AND m.Datum = date(d.Datum_dok)), 0) AS Vrednost
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_dok = 88 AND (d.DokrZbId IS NULL OR d.DokrZbId = '') AND date(d.Datum_dok) <= date(@Datum_Do)
  AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1)
ORDER BY d.Sifra_Kup, d.DokrID, s.RBr;
