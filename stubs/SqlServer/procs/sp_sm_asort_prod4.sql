-- Stand-in for SQL Server: procedure sp_sm_asort_prod4 @Sifra_Kup, @Sifra_Oe, @Sifra_Nar (UnvDM.AsortDob4; an order
-- of a-profak / a-nar_prod with Konfig DM5 D, on choosing the client or opening the order: the four weekly
-- sales shown beside an item of the order types Konfig tipnar_nedeli_prik lists): per article, what unit
-- @Sifra_Oe sold client @Sifra_Kup (Stavr, out I) in each of the last four weeks, Nedela1 the latest
-- seven days up to today. @Sifra_Nar does not narrow it.
SELECT s.Sifra_Art,
       SUM(CASE WHEN julianday(date('now')) - julianday(date(s.Datum_Dok)) < 7 THEN s.Kolic ELSE 0 END) AS Nedela1,
       SUM(CASE WHEN julianday(date('now')) - julianday(date(s.Datum_Dok)) >= 7 AND julianday(date('now')) - julianday(date(s.Datum_Dok)) < 14 THEN s.Kolic ELSE 0 END) AS Nedela2,
       SUM(CASE WHEN julianday(date('now')) - julianday(date(s.Datum_Dok)) >= 14 AND julianday(date('now')) - julianday(date(s.Datum_Dok)) < 21 THEN s.Kolic ELSE 0 END) AS Nedela3,
       SUM(CASE WHEN julianday(date('now')) - julianday(date(s.Datum_Dok)) >= 21 THEN s.Kolic ELSE 0 END) AS Nedela4
FROM Stavr s
WHERE s.Sifra_Kup = @Sifra_Kup AND s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'I'
  AND julianday(date('now')) - julianday(date(s.Datum_Dok)) BETWEEN 0 AND 27
GROUP BY s.Sifra_Art;
