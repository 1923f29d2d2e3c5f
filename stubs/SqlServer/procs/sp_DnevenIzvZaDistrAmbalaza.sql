-- Stand-in for SQL Server: procedure sp_DnevenIzvZaDistrAmbalaza (the packaging subreport of
-- a-dnizvdistr_PP): a unit's outgoing packaging (articles in KatAmb) in a period by carrier, with the
-- packaging range; @Podred 'A' (the screen's order by name) orders by the packaging's name.
SELECT a.Sifra_Prev, a.Sifra_Art AS Sifra_Amb, MIN(k.ImeAmb) AS ImeAmb, SUM(a.Kolic) AS Kolic
FROM AnalStavr a JOIN KatAmb k ON k.Sifra_Amb = a.Sifra_Art
WHERE a.VlIzl = 'I' AND a.Sifra_OE = @Sifra_OE
  AND (@Datum_DokOd IS NULL OR a.Datum_Dok >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR a.Datum_Dok < date(@Datum_DokDo, '+1 day'))
  AND (@Sifra_AmbOd IS NULL OR a.Sifra_Art >= @Sifra_AmbOd) AND (@Sifra_AmbDo IS NULL OR a.Sifra_Art <= @Sifra_AmbDo)
  AND (@Sifra_Prev IS NULL OR a.Sifra_Prev = @Sifra_Prev)
GROUP BY a.Sifra_Prev, a.Sifra_Art
ORDER BY a.Sifra_Prev, CASE WHEN @Podred = 'A' THEN MIN(k.ImeAmb) ELSE a.Sifra_Art END;
