-- Stand-in for SQL Server: procedure sp_PreglRutiPlan (IzvMatic.PreglRutiPlanZaPatnik, a-preglrutiplan
-- under a-ruti): the stored route plans (RutiPlan) valid on @Datum_Vaznost, of a salesman (or all, or those of group
-- @Sifra_GrPat, SGrPat)
-- and a weekday (or all): for each salesman and weekday the plan of the latest date not after it,
-- its clients in visiting order with name and address.
SELECT r.Sifra_Pat, p.ImePat, r.DenOdNedela, r.Datum_Od, r.Rbr, r.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto
FROM RutiPlan r LEFT JOIN Patnici p ON p.Sifra_Pat = r.Sifra_Pat LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
WHERE (@Sifra_Pat IS NULL OR r.Sifra_Pat = rtrim(@Sifra_Pat))
  AND (@Sifra_GrPat IS NULL OR r.Sifra_Pat IN (SELECT Sifra_Pat FROM SGrPat WHERE Sif_GrPat = rtrim(@Sifra_GrPat))) AND (@DenOdNedela IS NULL OR r.DenOdNedela = rtrim(@DenOdNedela))
  AND date(r.Datum_Od) = (SELECT MAX(date(v.Datum_Od)) FROM RutiPlan v WHERE v.Sifra_Pat = r.Sifra_Pat AND v.DenOdNedela = r.DenOdNedela
                          AND date(v.Datum_Od) <= date(@Datum_Vaznost))
ORDER BY r.Sifra_Pat, r.DenOdNedela, r.Rbr;
