-- Stand-in for SQL Server: procedure sp_IsplListaOtkup_PoArt, the payout list of milk purchase by
-- article (a-isplatni_listi, "po artikl"): the collective purchase notes of unit @Sifra_Oe and type
-- @Sifra_Dok in the period, one row a supplier and article with the quantity, the average fat of the
-- supplier's measurements of that article in the period (MerenjaZaArt), the price, the amount, the
-- flat-rate compensation (POsn % of the amount) and the sum to pay. Filters: the supplier's
-- collection point (@KDrugo1, Komint.Kdrugo1), private persons (@Priv_Lice, Komint.Priv_Lice) and an
-- excluded type of the intake receipts the note was made of (@KSifra_Dok).
-- @Datum_Presm (the day of the calculation) is always @Datum_Do from this screen and selects
-- nothing beyond the period.
SELECT d.Sifra_Kup, k.ImeKup, k.SMesto, s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Kolic,
    (SELECT AVG(m.Vrednost) FROM MerenjaZaArt m WHERE m.Sifra_Kup = d.Sifra_Kup AND m.Sifra_Art = s.Sifra_Art
        AND m.Datum >= date(@Datum_OD) AND m.Datum <= date(@Datum_Do)) AS Mast,
    ROUND(SUM(s.Kolic * s.Cena) / SUM(s.Kolic), 4) AS Cena, ROUND(SUM(s.Kolic * s.Cena), 2) AS Iznos,
    ROUND(SUM(s.Kolic * s.Cena * s.POsn / 100), 2) AS Nadomestok,
    ROUND(SUM(s.Kolic * s.Cena) + SUM(s.Kolic * s.Cena * s.POsn / 100), 2) AS ZaIsplata
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
    LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok
  AND date(d.Datum_dok) >= date(@Datum_OD) AND date(d.Datum_dok) <= date(@Datum_Do)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1) AND (@Priv_Lice IS NULL OR k.Priv_Lice = @Priv_Lice)
  AND (@KSifra_Dok IS NULL OR NOT EXISTS (SELECT 1 FROM Dokr o WHERE o.DokrZbId = d.DokrID AND o.Sifra_dok = @KSifra_Dok))
GROUP BY d.Sifra_Kup, s.Sifra_Art ORDER BY d.Sifra_Kup, s.Sifra_Art;
