-- Milk intake (ObrOtkupMleko, Prikazi): the intake suppliers, each with its receipt of one unit,
-- document type, day and article where there is one (quantity, document id and number), so that
-- a supplier's first receipt of a day is typed in its row (the supplier column is read-only): the
-- clients of the mark @KDrugo1 when one is chosen, else those who have delivered on this document
-- type.
SELECT k.Sifra_Kup, k.ImeKup, r.Kolic, r.DokrID, r.Broj_Dok
FROM Komint k
LEFT JOIN (SELECT d.Sifra_Kup, s.Kolic, d.DokrID, d.Broj_dok AS Broj_Dok
           FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
           WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND date(d.Datum_dok) = date(@Datum_Dok) AND s.Sifra_Art = @Sifra_Art) r
  ON r.Sifra_Kup = k.Sifra_Kup
WHERE (@KDrugo1 IS NOT NULL AND CAST(k.Kdrugo1 AS INTEGER) = CAST(@KDrugo1 AS INTEGER))
   OR (@KDrugo1 IS NULL AND EXISTS (SELECT 1 FROM Dokr d WHERE d.Sifra_Kup = k.Sifra_Kup AND d.Sifra_dok = @Sifra_Dok))
ORDER BY k.Sifra_Kup;
