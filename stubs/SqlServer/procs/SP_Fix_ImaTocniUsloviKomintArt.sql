-- Stand-in for SQL Server: procedure SP_Fix_ImaTocniUsloviKomintArt @VlIzl, @Tip_Sif_Kup, @Sif_Kup_Gen,
-- @Tip_Sif_Art, @Sif_Art_Gen, @Uces OUTPUT, @ImaUslovi OUTPUT (UnvUslKomerc.ImaTocniUsloviKomintArt;
-- a-matdok's items with Konfig TipCen asking for the discount and tipcenrab D, an article with a
-- subgroup discount): whether the client has conditions of its own on exactly this article in force
-- today (Usl_Komerc_Per), D with their discount, else N and 0.
SELECT CASE WHEN COUNT(*) > 0 THEN 'D' ELSE 'N' END AS ImaUslovi,
       COALESCE((SELECT Uces FROM Usl_Komerc_Per
                 WHERE VlIzl = @VlIzl AND Tip_Sif_Kup = @Tip_Sif_Kup AND Sif_Kup_Gen = @Sif_Kup_Gen
                   AND Tip_Sif_Art = @Tip_Sif_Art AND Sif_Art_Gen = @Sif_Art_Gen
                   AND date(Datum_Od) <= date('now', 'localtime')
                   AND (Datum_Do IS NULL OR date(Datum_Do) >= date('now', 'localtime'))
                 ORDER BY Datum_Od DESC LIMIT 1), 0) AS Uces
FROM Usl_Komerc_Per
WHERE VlIzl = @VlIzl AND Tip_Sif_Kup = @Tip_Sif_Kup AND Sif_Kup_Gen = @Sif_Kup_Gen
  AND Tip_Sif_Art = @Tip_Sif_Art AND Sif_Art_Gen = @Sif_Art_Gen
  AND date(Datum_Od) <= date('now', 'localtime')
  AND (Datum_Do IS NULL OR date(Datum_Do) >= date('now', 'localtime'));
