-- Stand-in for SQL Server: procedure sp_SporedbaPlanCeniPoDok, the outgoing items of a unit (or of
-- a group's units, @Sif_GrOrg) in the period against the planned price of the unit's group valid
-- on the document's date (a-sporplanceni, IzvMater.SporedbaPlanskiCeni); @TipDok a list of types.
SELECT s.Sifra_OE, s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Art, a.ImeArt, s.Kolic, s.Cena, c.Sif_GrOrg,
       c.Cena AS PlanCena, s.Cena - c.Cena AS Razlika, (s.Cena - c.Cena) * s.Kolic AS RazlikaIznos
FROM Stavr s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
JOIN CeniPlanski c ON c.Sifra_Art = s.Sifra_Art
    AND c.Sif_GrOrg IN (SELECT g.Sif_GrOrg FROM SGrOrg g WHERE g.Sifra_OE = s.Sifra_OE)
    AND date(c.Vazi_Od) = (SELECT MAX(date(c2.Vazi_Od)) FROM CeniPlanski c2
                          WHERE c2.Sif_GrOrg = c.Sif_GrOrg AND c2.Sifra_Art = c.Sifra_Art AND date(c2.Vazi_Od) <= date(s.Datum_Dok))
WHERE s.VlIzl = 'I'
  AND (@Sifra_oe IS NULL OR s.Sifra_OE = @Sifra_oe)
  AND (@Sif_GrOrg IS NULL OR c.Sif_GrOrg = @Sif_GrOrg)
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@TipDok IS NULL OR ',' || REPLACE(REPLACE(@TipDok, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
ORDER BY s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Art;
