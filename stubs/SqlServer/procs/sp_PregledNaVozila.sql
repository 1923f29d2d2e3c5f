-- Stand-in for SQL Server: procedure sp_PregledNaVozila (a-preglvozila, IzvMater.PreglVozila): the vehicles
-- (Vozila with their articles) received between @DatumOd and @DatumDo (the end date excluded: the screen
-- sends the day after), the date of their first incoming document; filters the article range, the
-- manufacturer @Kto (Vozila.Sifra_Kup), subgroup, year of make and model, chassis and engine numbers and
-- a name beginning with @ZapocnuvaSo, the article's divisions @Drugo1..@Drugo4, brand @Sifra_Drg (KatArt.Sifra_drg),
-- brand group @Sifra_Drg1 (DrgPodel.Sifra_drg1) and group @Sifra_Gr (of its subgroup).
WITH Vl AS (
    SELECT s.Sifra_Art, MIN(date(d.Datum_dok)) AS Datum_Vlez FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE d.VlIzl = 'V' GROUP BY s.Sifra_Art)
SELECT v.Sifra_Art, a.ImeArt, v.KomOznaka, v.BrSasija, v.BrMotor, v.GodProiz, v.GodModel, v.PotvrdaSoobr, v.Registracija,
       v.Sifra_Kup, k.ImeKup, Vl.Datum_Vlez
FROM Vozila v
JOIN KatArt a ON a.Sifra_Art = v.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = v.Sifra_Kup
LEFT JOIN Vl ON Vl.Sifra_Art = v.Sifra_Art
WHERE (@DatumOd IS NULL OR Vl.Datum_Vlez >= date(@DatumOd))
  AND (@DatumDo IS NULL OR Vl.Datum_Vlez < date(@DatumDo))
  AND (@Sifra_Art_Od IS NULL OR v.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR v.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR v.Sifra_Kup = @Kto)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@GodProiz IS NULL OR v.GodProiz = @GodProiz)
  AND (@ModGod IS NULL OR v.GodModel = @ModGod)
  AND (@BrSasija IS NULL OR v.BrSasija LIKE '%' || @BrSasija || '%')
  AND (@BrMotor IS NULL OR v.BrMotor LIKE '%' || @BrMotor || '%')
  AND (@ZapocnuvaSo IS NULL OR a.ImeArt LIKE @ZapocnuvaSo || '%')
  AND (@Drugo1 IS NULL OR CAST(a.Drugo1 AS INT) = CAST(@Drugo1 AS INT)) AND (@Drugo2 IS NULL OR CAST(a.Drugo2 AS INT) = CAST(@Drugo2 AS INT))
  AND (@Drugo3 IS NULL OR CAST(a.Drugo3 AS INT) = CAST(@Drugo3 AS INT)) AND (@Drugo4 IS NULL OR CAST(a.Drugo4 AS INT) = CAST(@Drugo4 AS INT))
  AND (@Sifra_Drg IS NULL OR CAST(a.Sifra_drg AS INT) = CAST(@Sifra_Drg AS INT))
  AND (@Sifra_Drg1 IS NULL OR CAST(a.Sifra_drg AS INT) IN (SELECT Sifra_Drg FROM DrgPodel WHERE Sifra_drg1 = @Sifra_Drg1))
  AND (@Sifra_Gr IS NULL OR a.Sifra_Podg IN (SELECT Sifra_Podg FROM Podgrupi WHERE Sifra_Gr = @Sifra_Gr))
ORDER BY v.Sifra_Art;
