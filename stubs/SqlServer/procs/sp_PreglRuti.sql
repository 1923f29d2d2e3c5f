-- Stand-in for SQL Server: procedure sp_PreglRuti (a-preglruti, IzvMatic.PreglRutiZaPatnik): the
-- salesmen's routes for days (RutiZaDatum) of @Sifra_Pat (or of the salesmen of group @Sifra_GrPat,
-- SGrPat) between @DatumOd and
-- @DatumDo (all dates without them), on weekday @DenOdNedela (1 Monday .. 7 Sunday), with the clients
-- in visiting order.
SELECT r.Sifra_Pat, p.ImePat, r.Datum, r.Rbr, r.Sifra_Kup, k.ImeKup, r.Sifra_Obj, k.Adresa, k.SMesto
FROM RutiZaDatum r
LEFT JOIN Patnici p ON p.Sifra_Pat = r.Sifra_Pat
LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
WHERE (@Sifra_Pat IS NULL OR r.Sifra_Pat = rtrim(@Sifra_Pat))
  AND (@Sifra_GrPat IS NULL OR r.Sifra_Pat IN (SELECT Sifra_Pat FROM SGrPat WHERE Sif_GrPat = rtrim(@Sifra_GrPat)))
  AND (@DatumOd IS NULL OR date(r.Datum) >= date(@DatumOd))
  AND (@DatumDo IS NULL OR date(r.Datum) <= date(@DatumDo))
  AND (@DenOdNedela IS NULL OR CAST(strftime('%w', r.Datum) AS INTEGER) = CAST(@DenOdNedela AS INTEGER) % 7)
ORDER BY r.Sifra_Pat, r.Datum, r.Rbr;
