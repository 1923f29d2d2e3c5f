-- Stand-in for SQL Server: procedure SP_Fix_DajCenaZaDatum @VlIzl, @Tip_Sif_Kup, @Sif_Kup_Gen,
-- @Tip_Sif_Art, @Sif_Art_Gen, @Datum (UnvUslKomerc.NajdiUslCena / NajdiSiteUsl; a-matdok's items
-- with Konfig TipCen (its second letter the buyer side, its third R: the discount) or
-- usl_ceni_fix_map, the orders, the retail and service screens): the dated commercial condition
-- (Usl_Komerc_Per) of that direction, buyer side and article side in force on @Datum, the latest
-- start first: its prices, discounts and payment term; no row when none.
SELECT Cena, MalCena, Uces, Dod_Uces, Rok_Dosp, DanCena, DanMalCena, Datum_Od, Datum_Do
FROM Usl_Komerc_Per
WHERE VlIzl = @VlIzl AND TRIM(COALESCE(Tip_Sif_Kup, '')) = TRIM(COALESCE(@Tip_Sif_Kup, ''))
  AND TRIM(COALESCE(Sif_Kup_Gen, '')) = TRIM(COALESCE(@Sif_Kup_Gen, ''))
  AND TRIM(COALESCE(Tip_Sif_Art, '')) = TRIM(COALESCE(@Tip_Sif_Art, ''))
  AND TRIM(COALESCE(Sif_Art_Gen, '')) = TRIM(COALESCE(@Sif_Art_Gen, ''))
  AND date(Datum_Od) <= date(@Datum) AND (Datum_Do IS NULL OR date(Datum_Do) >= date(@Datum))
ORDER BY Datum_Od DESC
LIMIT 1;
