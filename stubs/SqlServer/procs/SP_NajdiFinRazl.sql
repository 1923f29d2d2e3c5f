-- Stand-in for SQL Server: procedure SP_NajdiFinRazl, the differences of the average purchase price
-- (ObrFinRazl, a-upr_kart; SrediTekProsCena): per article of unit @Sifra_Oe (within @Sifra_Art_Od ..
-- @Sifra_Art_Do) the average purchase price of what came in from @Datum_Poc (all earlier when NULL)
-- to @Datum_Do, and what the goods sent out from @Datum_Od to @Datum_Do cost more at that average
-- than at the purchase prices they carry (Razlika); with @AzurNabCStavr 'D' their items take the
-- average as purchase price. Articles with no difference are left out; by code, with @Podr 'V'
-- ("podr. po vrednost") by the difference. @AzurProsCena is not read: the stand-in keeps no
-- stored average price to set. @Azur_DokMagCena and @Azur_DokMag_TipDok come always NULL (ObrFinRazl
-- fills them only for SP_UprosRedosled); @KoiOe, @Sifra_Oe_Baza, @KolkuVrtenja and @Datum_Do1 are
-- never sent to it (SP_NajdiFinRazl_Grupa's and SP_UprosRedosled's).
DROP TABLE IF EXISTS temp.ProsCena;
CREATE TEMP TABLE ProsCena AS
SELECT s.Sifra_Art, SUM(s.Kolic * s.NabCena) / SUM(s.Kolic) AS Cena
FROM Stavr s
WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'V' AND s.Kolic <> 0
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Datum_Poc IS NULL OR s.Datum_Dok >= date(@Datum_Poc)) AND s.Datum_Dok < date(@Datum_Do, '+1 day')
GROUP BY s.Sifra_Art HAVING SUM(s.Kolic) <> 0;
DROP TABLE IF EXISTS temp.FinRazl;
CREATE TEMP TABLE FinRazl AS
SELECT s.Sifra_Art, ROUND(SUM(s.Kolic * p.Cena) - SUM(s.Kolic * s.NabCena), 2) AS Razlika
FROM Stavr s JOIN temp.ProsCena p ON p.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'I'
  AND s.Datum_Dok >= date(@Datum_Od) AND s.Datum_Dok < date(@Datum_Do, '+1 day')
GROUP BY s.Sifra_Art;
UPDATE Stavr SET NabCena = (SELECT p.Cena FROM temp.ProsCena p WHERE p.Sifra_Art = Stavr.Sifra_Art)
WHERE @AzurNabCStavr = 'D' AND Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND VlIzl = 'I'
  AND Sifra_Art IN (SELECT Sifra_Art FROM temp.ProsCena)
  AND Datum_Dok >= date(@Datum_Od) AND Datum_Dok < date(@Datum_Do, '+1 day');
SELECT Sifra_Art, Razlika FROM temp.FinRazl WHERE Razlika <> 0 ORDER BY CASE WHEN @Podr = 'V' THEN Razlika END, Sifra_Art;
