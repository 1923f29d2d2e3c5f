-- Stand-in for SQL Server: procedure SP_NajdiFinRazl_Grupa, the differences of the average purchase
-- price of a group of units (ObrFinRazl in mode G, a-upr-grupa): as SP_NajdiFinRazl, but the average
-- is taken over what the units of group @KoiOe (SGrOrg) and the base unit @Sifra_Oe_Baza received
-- from @Datum_Poc (all earlier when NULL) to @Datum_Do, and the differences (Razlika) are what the
-- goods those units sent out from @Datum_Od to @Datum_Do cost more at that average than at the
-- purchase prices they carry; with @AzurNabCStavr 'D' those items take the average as purchase price.
DROP TABLE IF EXISTS temp.GrupaOE;
CREATE TEMP TABLE GrupaOE AS
SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOe UNION SELECT CAST(@Sifra_Oe_Baza AS INTEGER);
DROP TABLE IF EXISTS temp.ProsCenaGr;
CREATE TEMP TABLE ProsCenaGr AS
SELECT s.Sifra_Art, SUM(s.Kolic * s.NabCena) / SUM(s.Kolic) AS Cena
FROM Stavr s
WHERE s.Sifra_OE IN (SELECT Sifra_OE FROM temp.GrupaOE) AND s.VlIzl = 'V' AND s.Kolic <> 0
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Datum_Poc IS NULL OR s.Datum_Dok >= date(@Datum_Poc)) AND s.Datum_Dok < date(@Datum_Do, '+1 day')
GROUP BY s.Sifra_Art HAVING SUM(s.Kolic) <> 0;
DROP TABLE IF EXISTS temp.FinRazlGr;
CREATE TEMP TABLE FinRazlGr AS
SELECT s.Sifra_Art, ROUND(SUM(s.Kolic * p.Cena) - SUM(s.Kolic * s.NabCena), 2) AS Razlika
FROM Stavr s JOIN temp.ProsCenaGr p ON p.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_OE IN (SELECT Sifra_OE FROM temp.GrupaOE) AND s.VlIzl = 'I'
  AND s.Datum_Dok >= date(@Datum_Od) AND s.Datum_Dok < date(@Datum_Do, '+1 day')
GROUP BY s.Sifra_Art;
UPDATE Stavr SET NabCena = (SELECT p.Cena FROM temp.ProsCenaGr p WHERE p.Sifra_Art = Stavr.Sifra_Art)
WHERE @AzurNabCStavr = 'D' AND Sifra_OE IN (SELECT Sifra_OE FROM temp.GrupaOE) AND VlIzl = 'I'
  AND Sifra_Art IN (SELECT Sifra_Art FROM temp.ProsCenaGr)
  AND Datum_Dok >= date(@Datum_Od) AND Datum_Dok < date(@Datum_Do, '+1 day');
SELECT Sifra_Art, Razlika FROM temp.FinRazlGr WHERE Razlika <> 0 ORDER BY Sifra_Art;
