-- Stand-in for SQL Server: procedure sp_SmeniMagCena, one day of ObrSmeniMagCena (a-prommagcena):
-- the outgoing items of that day (of a unit, a document and an article range when given) get as
-- their warehouse price the average price of the article's receipts in the unit up to that day
-- (a receipt's warehouse price, or its price when it has none).
UPDATE Stavr SET MagCena = (
    SELECT SUM(v.Kolic * COALESCE(NULLIF(v.MagCena, 0), v.Cena)) / SUM(v.Kolic) FROM Stavr v
    WHERE v.Sifra_OE = Stavr.Sifra_OE AND v.Sifra_Art = Stavr.Sifra_Art AND v.VlIzl = 'V'
      AND date(v.Datum_Dok) <= date(Stavr.Datum_Dok))
WHERE VlIzl = 'I' AND date(Datum_Dok) = date(@Datum_Dok)
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE)
  AND (@Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok) AND (@Broj_Dok IS NULL OR Broj_Dok = @Broj_Dok)
  AND (@Sifra_Art_Od IS NULL OR Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR Sifra_Art <= @Sifra_Art_Do)
  AND EXISTS (SELECT 1 FROM Stavr v WHERE v.Sifra_OE = Stavr.Sifra_OE AND v.Sifra_Art = Stavr.Sifra_Art
      AND v.VlIzl = 'V' AND date(v.Datum_Dok) <= date(Stavr.Datum_Dok) AND v.Kolic <> 0);
