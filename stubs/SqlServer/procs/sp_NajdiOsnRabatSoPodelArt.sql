-- Stand-in for SQL Server: procedure sp_NajdiOsnRabatSoPodelArt @Datum_Dok, @Rok, @Sifra_Podelba,
-- @Sifra_Tip, @OsnRabat OUTPUT (UnvRabat.ZemiOsnRabatSoPodelArt; a-matdok's and the orders' items
-- when Konfig RabatPoPodelArt is D in a unit of three discounts with quantity conditions, OrgEd
-- Rabati3 3, KolicUslRabat D): the base discount of the articles' group @Sifra_Podelba (KatArt.Drugo1)
-- for client type @Sifra_Tip on the document's date, from the dated commercial conditions of the
-- goods (Usl_Komerc_Per, direction I, article side by subgroup Tip_Sif_Art P, buyer side by client
-- type T or for all ''), the row for the type before the general one, the latest start first, a
-- payment term Rok_Dosp (0 any) that @Rok keeps to; 0 when none.
SELECT COALESCE((SELECT Uces FROM Usl_Komerc_Per
                 WHERE VlIzl = 'I' AND Tip_Sif_Art = 'P' AND Sif_Art_Gen = @Sifra_Podelba
                   AND (Tip_Sif_Kup = '' OR (Tip_Sif_Kup = 'T' AND Sif_Kup_Gen = @Sifra_Tip))
                   AND date(Datum_Od) <= date(@Datum_Dok)
                   AND (Datum_Do IS NULL OR date(Datum_Do) >= date(@Datum_Dok))
                   AND (COALESCE(Rok_Dosp, 0) = 0 OR CAST(@Rok AS INTEGER) <= Rok_Dosp)
                 ORDER BY CASE WHEN Tip_Sif_Kup = 'T' THEN 0 ELSE 1 END, Datum_Od DESC LIMIT 1), 0) AS OsnRabat;
