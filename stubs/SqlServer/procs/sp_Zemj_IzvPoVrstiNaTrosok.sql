-- Stand-in for SQL Server: procedure sp_Zemj_IzvPoVrstiNaTrosok, the costs booked by kind of cost
-- (a-sintet-vrst-tros): the parts of the journal's postings spread over divisions, cost centres and
-- kinds of cost (GstAnDiv), dated @Datum_Od..@Datum_Do, of unit @Sifra_Oe or of the units of group
-- @GrOrg, of division @Sifra_Div and cost centre @Sifra_TrosM when given; debit, credit and balance.
SELECT a.Sifra_TrosV, COALESCE(v.ImeTrosV, '') AS ImeTrosV, sum(a.Dolzi) AS Dolzi, sum(a.Pobaruva) AS Pobaruva,
       sum(a.Dolzi) - sum(a.Pobaruva) AS Saldo
FROM GstAnDiv a JOIN GStav g ON g.GStID = a.GStID
LEFT JOIN TrosokVid v ON v.Sifra_TrosV = a.Sifra_TrosV
WHERE date(g.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND (@Sifra_Oe IS NULL OR g.Sifra_OE = @Sifra_Oe)
  AND (@GrOrg IS NULL OR g.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @GrOrg))
  AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div) AND (@Sifra_TrosM IS NULL OR a.Sifra_TrosM = @Sifra_TrosM)
GROUP BY a.Sifra_TrosV, v.ImeTrosV
ORDER BY a.Sifra_TrosV;
