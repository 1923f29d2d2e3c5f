-- Stand-in for SQL Server: procedure sp_PreglCenPoPodgr_TipKup @Drugo1, @TipKup (IzvMater.KorPreglFakt.vb
-- PreglCenPoPodgrKup; a-pregl-cenpopodgr with Konfig PodelArtVoCenPoPodgr 1): the discounts the
-- client-type groups (Gtipkup) have on the articles' divisions: the rows of CenPoPodgr kept under a
-- group's code with kind A (an article division, Drugo1, as a-cenkompodgr saves them), with the group's
-- and the division's names, of group @TipKup and division @Drugo1 when given, by group and division.
SELECT p.TipKup, g.ImeTipKup, p.Sifra_Podelba, d.Ime AS Ime_Podelba, p.Uces, IFNULL(p.Uces2, 0) AS Uces2, IFNULL(p.Cena, 0) AS Cena
FROM CenPoPodgr p JOIN Gtipkup g ON g.TipKup = p.TipKup
LEFT JOIN lkp_Drugo1 d ON CAST(d.Sifra AS TEXT) = p.Sifra_Podelba
WHERE p.Tip_Podelba = 'A'
  AND (@TipKup IS NULL OR p.TipKup = @TipKup)
  AND (@Drugo1 IS NULL OR p.Sifra_Podelba = CAST(@Drugo1 AS TEXT))
ORDER BY p.TipKup, p.Sifra_Podelba;
