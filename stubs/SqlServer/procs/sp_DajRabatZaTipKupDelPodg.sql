-- Stand-in for SQL Server: procedure sp_DajRabatZaTipKupDelPodg @Sifra_Kup, @Sifra_Art, @TocnoZaKup,
-- @Uces OUTPUT (UnvUslKomerc.ZemiRabatOdCenPoPodgr; a-matdok's items, and the orders', when the
-- sixth letter of Konfig usl_ceni_fix_map is R (client or its type) or U (the client only)): the
-- discount on the article's subgroup (KatArt.Sifra_Podg) in force today from the commercial
-- conditions (Usl_Komerc_Per, direction I, article side 3): the client's own (buyer K), or with
-- @TocnoZaKup N failing that its client type's (buyer T, Komint.Sifra_Tip); 0 when none.
SELECT COALESCE(
    (SELECT u.Uces FROM Usl_Komerc_Per u JOIN KatArt k ON k.Sifra_Art = @Sifra_Art
     WHERE u.VlIzl = 'I' AND u.Tip_Sif_Kup = 'K' AND u.Sif_Kup_Gen = @Sifra_Kup
       AND u.Tip_Sif_Art = '3' AND u.Sif_Art_Gen = k.Sifra_Podg
       AND date(u.Datum_Od) <= date('now', 'localtime') AND (u.Datum_Do IS NULL OR date(u.Datum_Do) >= date('now', 'localtime'))
     ORDER BY u.Datum_Od DESC LIMIT 1),
    (SELECT u.Uces FROM Usl_Komerc_Per u JOIN KatArt k ON k.Sifra_Art = @Sifra_Art JOIN Komint c ON c.Sifra_Kup = @Sifra_Kup
     WHERE @TocnoZaKup <> 'D' AND u.VlIzl = 'I' AND u.Tip_Sif_Kup = 'T' AND u.Sif_Kup_Gen = c.Sifra_Tip
       AND u.Tip_Sif_Art = '3' AND u.Sif_Art_Gen = k.Sifra_Podg
       AND date(u.Datum_Od) <= date('now', 'localtime') AND (u.Datum_Do IS NULL OR date(u.Datum_Do) >= date('now', 'localtime'))
     ORDER BY u.Datum_Od DESC LIMIT 1), 0) AS Uces;
