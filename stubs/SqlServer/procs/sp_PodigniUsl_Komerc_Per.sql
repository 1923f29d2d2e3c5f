-- Stand-in for SQL Server: procedure sp_PodigniUsl_Komerc_Per (BazaUslKomercPer.PodigniPoBaranje),
-- the rows of MaskUslKomercPer: every code of the article side @Tip_Sif_Art (A the articles, by
-- the filters @Sifra_Gr, @Sifra_Podg, @Sifra_Drg; D the suppliers of the articles, KatArt.Kto;
-- '' all goods, one row per payment term, ObrKomercUsl; any other the subgroups) with its conditions for the buyer (@VlIzl, @Tip_Sif_Kup, @Sif_Kup_Gen)
-- valid on @Datum_Od: the row of that date, or with @ZemiOdPrethCen 'D' the latest one before it.
-- @DajSamoArt 'D' gives only the codes that have conditions. Its only caller (MaskUslKomercPer) always
-- sends @Ostanati 'N' and @Sif_GrOrg_ZaZal NULL, and never @SamoZaDadKup: none of them is read.
SELECT g.Sif_Art_Gen, g.ImeArt, COALESCE(u.Rok_Dosp, 0) AS Rok_Dosp, u.Datum_Do, COALESCE(u.Uces, 0) AS Uces,
       COALESCE(u.Dod_Uces, 0) AS Dod_Uces, COALESCE(u.Cena, 0) AS Cena, COALESCE(u.MalCena, 0) AS MalCena,
       CASE WHEN COALESCE(u.Cena, 0) <> 0 THEN round((u.MalCena / u.Cena - 1) * 100, 2) ELSE 0 END AS Proc_Marza,
       COALESCE(u.DanCena, 'N') AS DanCena, COALESCE(u.DanMalCena, 'N') AS DanMalCena
FROM (SELECT a.Sifra_Art AS Sif_Art_Gen, a.ImeArt FROM KatArt a LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
      WHERE @Tip_Sif_Art = 'A' AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
        AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Drg IS NULL OR a.Sifra_drg = @Sifra_Drg)
      UNION ALL
      SELECT k.Sifra_Kup, k.ImeKup FROM Komint k WHERE @Tip_Sif_Art = 'D' AND k.Sifra_Kup IN (SELECT Kto FROM KatArt)
      UNION ALL
      SELECT '', '' WHERE COALESCE(@Tip_Sif_Art, '') = ''
      UNION ALL
      SELECT p.Sifra_Podg, p.Ime_Podg FROM Podgrupi p WHERE @Tip_Sif_Art NOT IN ('A', 'D', '')) g
LEFT JOIN Usl_Komerc_Per u ON u.VlIzl = @VlIzl AND u.Tip_Sif_Kup = trim(@Tip_Sif_Kup) AND u.Sif_Kup_Gen = trim(@Sif_Kup_Gen)
      AND u.Tip_Sif_Art = COALESCE(@Tip_Sif_Art, '') AND u.Sif_Art_Gen = g.Sif_Art_Gen
      AND u.Datum_Od = (SELECT MAX(x.Datum_Od) FROM Usl_Komerc_Per x
                        WHERE x.VlIzl = u.VlIzl AND x.Tip_Sif_Kup = u.Tip_Sif_Kup AND x.Sif_Kup_Gen = u.Sif_Kup_Gen
                          AND x.Tip_Sif_Art = u.Tip_Sif_Art AND x.Sif_Art_Gen = u.Sif_Art_Gen
                          AND (date(x.Datum_Od) = date(@Datum_Od) OR (@ZemiOdPrethCen = 'D' AND date(x.Datum_Od) < date(@Datum_Od))))
WHERE COALESCE(@DajSamoArt, 'N') <> 'D' OR u.Sif_Art_Gen IS NOT NULL
ORDER BY g.Sif_Art_Gen, u.Rok_Dosp;
