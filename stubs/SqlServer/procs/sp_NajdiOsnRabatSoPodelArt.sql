-- Stand-in for SQL Server: procedure sp_NajdiOsnRabatSoPodelArt @Datum_Dok, @Rok, @Sifra_Podelba,
-- @Sifra_Tip, @OsnRabat OUTPUT (UnvRabat.ZemiOsnRabatSoPodelArt; a-matdok's and the orders' items
-- when Konfig RabatPoPodelArt is D in a unit of three discounts with quantity conditions, OrgEd
-- Rabati3 3, KolicUslRabat D): the base discount of the articles' group @Sifra_Podelba
-- (KatArt.Drugo1) for client type @Sifra_Tip on the document's date, from the dated commercial
-- conditions by client type that a-komercusltip writes (Usl_Komerc_Per, direction I, buyer side T
-- and the type, article side of the kind Konfig PodelArtZaRabat names and the group, or all goods
-- ''); a group's row before all goods', the latest start first, a payment term Rok_Dosp (0 any)
-- that @Rok keeps to; 0 when none.
SELECT COALESCE((SELECT u.Uces FROM Usl_Komerc_Per u
                 WHERE u.VlIzl = 'I' AND u.Tip_Sif_Kup = 'T' AND u.Sif_Kup_Gen = @Sifra_Tip
                   AND ((u.Tip_Sif_Art = (SELECT PodelArtZaRabat FROM Konfig) AND u.Sif_Art_Gen = @Sifra_Podelba)
                        OR COALESCE(u.Tip_Sif_Art, '') = '')
                   AND date(u.Datum_Od) <= date(@Datum_Dok)
                   AND (u.Datum_Do IS NULL OR date(u.Datum_Do) >= date(@Datum_Dok))
                   AND (COALESCE(u.Rok_Dosp, 0) = 0 OR CAST(@Rok AS INTEGER) <= u.Rok_Dosp)
                 ORDER BY CASE WHEN COALESCE(u.Tip_Sif_Art, '') = '' THEN 1 ELSE 0 END, u.Datum_Od DESC LIMIT 1), 0) AS OsnRabat;
