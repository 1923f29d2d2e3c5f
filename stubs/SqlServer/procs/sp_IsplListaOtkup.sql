-- Stand-in for SQL Server: procedure sp_IsplListaOtkup, the payout list of milk purchase by supplier
-- (a-isplatni_listi without "po artikl"): the collective purchase notes of unit @Sifra_Oe and type
-- @Sifra_Dok up to the day of the calculation @Datum_Presm, one row a supplier with the quantity,
-- the amount, the flat-rate compensation (POsn % of the amount) and the sum to pay; the collection
-- point (@KDrugo1) and an excluded type of the intake receipts (@KSifra_Dok) filter as by article.
SELECT d.Sifra_Kup, k.ImeKup, k.SMesto, SUM(s.Kolic) AS Kolic, ROUND(SUM(s.Kolic * s.Cena), 2) AS Iznos,
    ROUND(SUM(s.Kolic * s.Cena * s.POsn / 100), 2) AS Nadomestok,
    ROUND(SUM(s.Kolic * s.Cena) + SUM(s.Kolic * s.Cena * s.POsn / 100), 2) AS ZaIsplata
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND date(d.Datum_dok) <= date(@Datum_Presm)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1)
  AND (@KSifra_Dok IS NULL OR NOT EXISTS (SELECT 1 FROM Dokr o WHERE o.DokrZbId = d.DokrID AND o.Sifra_dok = @KSifra_Dok))
GROUP BY d.Sifra_Kup ORDER BY d.Sifra_Kup;
