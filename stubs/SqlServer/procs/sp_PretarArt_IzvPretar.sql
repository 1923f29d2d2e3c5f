-- Stand-in for SQL Server: procedure sp_PretarArt_IzvPretar, the re-tariffing report (a-izv_prom_ceni
-- "Izv pretar", IzvMater.IzvRazlCeni): the price changes (RazlCeni) of unit @Sifra_OE (or of the unit
-- group @KoiOE) dated @Datum_Od to @Datum_Do, of the articles @Sifra_Art_Od to @Sifra_Art_Do, group,
-- subgroup and location when given (@Sifra_Kup, a supplier, is the article's account, KatArt.kto),
-- each with the article's tariff and rate and the stock's value and the tax in it (prices carry the
-- tax) at the old and at the new price. @ZgolNam 'Z' keeps the raised prices, 'N' the lowered ones;
-- @KoiArt keeps by the quantity changed: R not zero, P positive, N negative, E zero, S all.
-- @Podred 'I' orders by name, otherwise by code.
SELECT r.Sifra_Razl, r.Broj_Razl, r.Datum_Razl, r.Sifra_OE, r.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, a.Sifra_Tar AS Sifra_Tar, IFNULL(t.ProcOsn, 0) AS ProcOsn,
       r.Kolic, r.PocetnaCena, r.KrajnaCena,
       ROUND(r.Kolic * r.PocetnaCena, 2) AS StaraVrednost, ROUND(r.Kolic * r.KrajnaCena, 2) AS NovaVrednost,
       ROUND(r.Kolic * r.PocetnaCena * IFNULL(t.ProcOsn, 0) / (100.0 + IFNULL(t.ProcOsn, 0)), 2) AS StarDanok,
       ROUND(r.Kolic * r.KrajnaCena * IFNULL(t.ProcOsn, 0) / (100.0 + IFNULL(t.ProcOsn, 0)), 2) AS NovDanok,
       ROUND(r.Kolic * (r.KrajnaCena - r.PocetnaCena), 2) AS Razlika
FROM RazlCeni r JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
     LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_OE IS NULL OR r.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR r.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(r.Datum_Razl) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(r.Datum_Razl) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR r.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR r.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR a.kto = @Sifra_Kup)
  AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
  AND (@ZgolNam IS NULL OR (@ZgolNam = 'Z' AND r.KrajnaCena > r.PocetnaCena) OR (@ZgolNam = 'N' AND r.KrajnaCena < r.PocetnaCena))
  AND (IFNULL(@KoiArt, 'S') = 'S' OR (@KoiArt = 'R' AND r.Kolic <> 0) OR (@KoiArt = 'P' AND r.Kolic > 0)
       OR (@KoiArt = 'N' AND r.Kolic < 0) OR (@KoiArt = 'E' AND r.Kolic = 0))
ORDER BY CASE WHEN @Podred = 'I' THEN a.ImeArt ELSE r.Sifra_Art END, r.Datum_Razl, r.Broj_Razl;
