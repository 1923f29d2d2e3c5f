-- Stand-in for SQL Server: procedure sp_DajDokZaDokrVoZbirniSR (a-obrzbpri with Konfig drzava SR, ObrZbPri):
-- as sp_DajDokZaDokrVoZbirni, the items of the milk intake receipts (type 88) between @Datum_Od and
-- @Datum_Do in no collective note yet, of the suppliers @Sifra_Kup_Od to @Sifra_Kup_Do and collection
-- point @KDrugo1, by supplier, with the fat measured that day (Vrednost).
SELECT d.Sifra_Kup, s.Sifra_Art, d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, s.Cena, s.Kolic, s.MagCena,
    COALESCE((SELECT AVG(m.Vrednost) FROM MerenjaZaArt m WHERE m.Sifra_Kup = d.Sifra_Kup AND m.Sifra_Art = s.Sifra_Art
        AND m.Datum = date(d.Datum_dok)), 0) AS Vrednost
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_dok = 88 AND (d.DokrZbId IS NULL OR d.DokrZbId = '')
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND date(d.Datum_dok) <= date(@Datum_Do)
  AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1)
ORDER BY d.Sifra_Kup, d.DokrID, s.RBr;
