-- Stand-in for SQL Server: procedure sp_Cenovnici_Istorija (IzvMater.PrCenArtPer with history,
-- a-cenartper_ist): every price of the conditions by date (Usl_Komerc_Per) that started between
-- @Datum_Od and @Datum_Do, each with its end (the next row's start), for the article side
-- @Tip_Sif_Art and the buyer (@Tip_Sif_Kup / @Sif_Kup_Gen, a blank kind the general price list),
-- by the article filters (empty ones come as NULL; @KFADrugoN 'D' excludes attribute N's value
-- instead); the same columns as sp_Cenovnik_NaDatum, whose grid layout the report takes. The
-- clients' general conditions (IzvMater.PrOpstiUsloviKomint, a-opst_usl_kom) send no @VlIzl,
-- @Tip_Sif_Art '' (all goods, by payment term) and with no client neither @Tip_Sif_Kup nor
-- @Sif_Kup_Gen: then every client's.
-- @Kto (the supplier) goes only to sp_Cenovnik_NaDatum: with the history IzvMater.PrCenArtPer sends
-- @Datum_Do instead, so nothing reaches here for it.
SELECT u.Tip_Sif_Kup, u.Sif_Kup_Gen, k.ImeKup, u.Sif_Art_Gen AS Sifra_Art, a.ImeArt, a.EdMera, a.Sifra_Podg, p.Sifra_Gr, a.Kto, u.Datum_Od,
       COALESCE(u.Datum_Do, (SELECT datetime(MIN(n.Datum_Od), '-1 day') FROM Usl_Komerc_Per n
           WHERE n.VlIzl = u.VlIzl AND n.Tip_Sif_Kup = u.Tip_Sif_Kup AND n.Sif_Kup_Gen = u.Sif_Kup_Gen
             AND n.Tip_Sif_Art = u.Tip_Sif_Art AND n.Sif_Art_Gen = u.Sif_Art_Gen AND n.Datum_Od > u.Datum_Od)) AS Datum_Do,
       u.Cena, u.MalCena, CASE WHEN u.Cena <> 0 THEN round((u.MalCena / u.Cena - 1) * 100, 2) ELSE 0 END AS Proc_Marza,
       u.Uces, u.Dod_Uces, u.Rok_Dosp, a.Cena AS KatCena, a.MalCena AS KatMalCena
FROM Usl_Komerc_Per u LEFT JOIN KatArt a ON a.Sifra_Art = u.Sif_Art_Gen LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN Komint k ON u.Tip_Sif_Kup = 'K' AND k.Sifra_Kup = u.Sif_Kup_Gen
WHERE (@VlIzl IS NULL OR u.VlIzl = @VlIzl) AND u.Tip_Sif_Art = COALESCE(@Tip_Sif_Art, '')
  AND ((@Tip_Sif_Kup IS NULL AND @Sif_Kup_Gen IS NULL AND u.Tip_Sif_Kup = 'K') OR (u.Tip_Sif_Kup = trim(COALESCE(@Tip_Sif_Kup, ''))
  AND u.Sif_Kup_Gen = CASE WHEN trim(COALESCE(@Tip_Sif_Kup, '')) = '' THEN '' ELSE trim(COALESCE(@Sif_Kup_Gen, '')) END))
  AND date(u.Datum_Od) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Drg IS NULL OR a.Sifra_drg = @Sifra_Drg)
  AND (@ADrugo1 IS NULL OR (COALESCE(a.Drugo1, 0) = @ADrugo1) = (COALESCE(@KFADrugo1, 'N') <> 'D'))
  AND (@ADrugo2 IS NULL OR (COALESCE(a.Drugo2, 0) = @ADrugo2) = (COALESCE(@KFADrugo2, 'N') <> 'D'))
  AND (@ADrugo3 IS NULL OR (COALESCE(a.Drugo3, 0) = @ADrugo3) = (COALESCE(@KFADrugo3, 'N') <> 'D'))
  AND (@ADrugo4 IS NULL OR (COALESCE(a.Drugo4, 0) = @ADrugo4) = (COALESCE(@KFADrugo4, 'N') <> 'D'))
  AND (@ADrugo5 IS NULL OR (COALESCE(a.Drugo5, 0) = @ADrugo5) = (COALESCE(@KFADrugo5, 'N') <> 'D'))
ORDER BY u.Sif_Kup_Gen, CASE WHEN @Podr = 'I' THEN a.ImeArt ELSE u.Sif_Art_Gen END, u.Datum_Od, u.Rok_Dosp;
