-- Stand-in for SQL Server: procedure sp_Pregl_Nalog_SubAn_Divizii (IzvNal.PreglNalog by divisions:
-- a-preglnalog "Po divizii" with Konfig divizspec D or T, and MaskGKNal's print): the lines of
-- sp_Pregl_Nalog_SubAn (journal @Sifra_Nal / @Broj_Nal's ledger lines, view GKStav, of the unit
-- asked) with their division's name, by division; the outputs @Datum_Nalog and @DaliDev as its
-- columns. @Datum_Nalog_Od, @Datum_Nalog_Do and @SoGrOrg (always 'N') come only from the date-range
-- layout (KojIzv DTN: no menu code opens it, and it has no "Po divizii" box).
SELECT s.Sifra_Nal AS Sifra_Nal, s.Broj_Nal AS Broj_Nal, s.Datum_Nal AS Datum_Nal, s.RbrNalog AS RbrNalog,
       s.Kto_Anal AS Kto_Anal, COALESCE(n.ImeAnal, '') AS ImeAnal, s.Kto_Sint AS Kto_Sint, COALESCE(i.ImeSint, '') AS ImeSint,
       s.Sifra_OE AS Sifra_OE, COALESCE(o.ImeOrg, '') AS ImeOrg, COALESCE(s.Sifra_Kup, '') AS Sifra_Kup, COALESCE(k.ImeKup, '') AS ImeKup,
       s.Sifra_Dok AS Sifra_Dok, s.Broj_Dok AS Broj_Dok, s.Datum_Dok AS Datum_Dok, s.Opis AS Opis, s.Opis2 AS Opis2,
       s.Dolzi AS Dolzi, s.Pobaruva AS Pobaruva, s.KojaVal AS KojaVal, s.Dev_Dolzi AS Dev_Dolzi, s.Dev_Pobaruva AS Dev_Pobaruva,
       s.Sifra_Div AS Sifra_Div, COALESCE(v.ImeDiv, '') AS ImeDiv, s.Datum_Nal AS Datum_Nalog,
       MAX(CASE WHEN s.KojaVal <> '' AND (s.Dev_Dolzi <> 0 OR s.Dev_Pobaruva <> 0) THEN 'D' ELSE 'N' END) OVER () AS DaliDev
FROM GKStav s
LEFT JOIN Anal n ON n.Kto_Anal = s.Kto_Anal
LEFT JOIN Sint i ON i.Kto_Sint = s.Kto_Sint
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
LEFT JOIN Divizii v ON CAST(v.Sifra_Div AS TEXT) = s.Sifra_Div
WHERE s.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND s.Broj_Nal = CAST(@Broj_Nal AS INTEGER)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOE))
ORDER BY s.Sifra_Div, s.RbrNalog, s.GStID, s.Datum_Dok, s.Broj_Dok;
