-- Stand-in for SQL Server: procedure sp_Pregl_RazlCeniProbl (IzvMater.NesprovPromC, a-pregl_nesprovpromC
-- and after a-grppromcenasemamarza): the price changes by margin scheme that were not carried out
-- (RazlCeniProbl) from @Datum_Od (to @Datum_Do), with the unit group, article range, group, subgroup,
-- supplier account and margin group of the article.
SELECT r.Datum_Probl, r.Sif_GrOrg, r.Sifra_Art, a.ImeArt, r.StaraCena, r.NabCena, r.Proc_Marza, r.NovaCena, r.Proc_Prom
FROM RazlCeniProbl r JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Datum_Od IS NULL OR date(r.Datum_Probl) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(r.Datum_Probl) <= date(@Datum_Do))
  AND (@Sif_GrOrg IS NULL OR r.Sif_GrOrg = @Sif_GrOrg)
  AND (@Sifra_Art_Od IS NULL OR r.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR r.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Grupa_Marza IS NULL OR COALESCE(NULLIF(a.Grupa_Marza, 0), NULLIF(p.Grupa_Marza, 0), @Grupa_Marza) = @Grupa_Marza)
ORDER BY r.Datum_Probl, r.Sif_GrOrg, r.Sifra_Art;
