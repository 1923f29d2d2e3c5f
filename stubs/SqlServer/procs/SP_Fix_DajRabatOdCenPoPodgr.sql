-- Stand-in for SQL Server: procedure SP_Fix_DajRabatOdCenPoPodgr @Sifra_Kup, @Sifra_Art, @Uces OUTPUT
-- (UnvUslKomerc.ZemiStatickiUsloviOdCenPoPodgr; a-matdok's items of an outgoing document with
-- Konfig TipCen asking for the discount and tipcenrab D): the discount of the client's conditions
-- on the article's subgroup in force today (Usl_Komerc_Per, direction I, buyer K @Sifra_Kup,
-- article side 3 the subgroup KatArt.Sifra_Podg, as a-uslkomperkupkomb writes them), the latest
-- start first; 0 when none.
SELECT COALESCE((SELECT u.Uces FROM Usl_Komerc_Per u JOIN KatArt k ON k.Sifra_Art = @Sifra_Art
                 WHERE u.VlIzl = 'I' AND u.Tip_Sif_Kup = 'K' AND u.Sif_Kup_Gen = @Sifra_Kup
                   AND u.Tip_Sif_Art = '3' AND u.Sif_Art_Gen = k.Sifra_Podg
                   AND date(u.Datum_Od) <= date('now', 'localtime')
                   AND (u.Datum_Do IS NULL OR date(u.Datum_Do) >= date('now', 'localtime'))
                 ORDER BY u.Datum_Od DESC LIMIT 1), 0) AS Uces;
