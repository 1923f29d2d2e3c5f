-- Stand-in for SQL Server: procedure sp_DajDokZaDokrVoDetalni (a-pregmlek): the milk intake
-- receipts (type 88) of the suppliers @Sifra_Kup_Od..@Sifra_Kup_Do (a NULL bound is open) in the
-- period, one row an item with the fat measured that day (MerenjaZaArt) and the amount; @KDrugo1
-- keeps the suppliers of one collection point (Komint.Kdrugo1); @SamoPregl 'D' only reviews.
-- @SamoPregl is always D from this screen (a review): the same rows, nothing is marked.
SELECT d.Sifra_Kup, k.ImeKup, d.Sifra_oe, d.Broj_dok, date(d.Datum_dok) AS Datum_Dok, s.Sifra_Art, a.ImeArt, s.Kolic,
    (SELECT m.Vrednost FROM MerenjaZaArt m WHERE m.Sifra_Kup = d.Sifra_Kup AND m.Sifra_Art = s.Sifra_Art AND m.Datum = date(d.Datum_dok)) AS Mast,
    s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
    LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_dok = 88 AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
  AND date(d.Datum_dok) >= date(@Datum_Od) AND date(d.Datum_dok) <= date(@Datum_Do)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1)
ORDER BY d.Sifra_Kup, d.Datum_dok, d.Broj_dok;
