-- Stand-in for SQL Server: procedure sp_PreglCenPoPodgr_Kup, the clients' own discounts by part of the
-- assortment (a-pregl-cenpopodgr, IzvMater.PreglCenPoPodgrKup): the rows of CenPoPodgr kept under a
-- client's code (TipKup a Komint code, as a-cenkompodgr saves them): kind B a subgroup, C a group, A a
-- category (Drugo7), each with the client's and the part's name; of client @Sifra_Kup, of subgroup
-- @Sifra_Podg (or the subgroups of group @Sifra_Gr) and category @Drugo7 when given, by client and part.
SELECT p.TipKup AS Sifra_Kup, k.ImeKup, p.Tip_Podelba, p.Sifra_Podelba,
       CASE p.Tip_Podelba WHEN 'B' THEN g.Ime_Podg WHEN 'C' THEN r.Ime_Gr
            ELSE (SELECT Ime FROM lkp_Drugo7 d WHERE CAST(d.Sifra AS TEXT) = p.Sifra_Podelba) END AS Ime_Podelba,
       p.Uces, IFNULL(p.Uces2, 0) AS Uces2, IFNULL(p.Cena, 0) AS Cena
FROM CenPoPodgr p JOIN Komint k ON k.Sifra_Kup = p.TipKup
LEFT JOIN Podgrupi g ON p.Tip_Podelba = 'B' AND g.Sifra_Podg = p.Sifra_Podelba
LEFT JOIN Grupi r ON p.Tip_Podelba = 'C' AND r.Sifra_Gr = p.Sifra_Podelba
WHERE p.Tip_Podelba IN ('A', 'B', 'C')
  AND (@Sifra_Kup IS NULL OR p.TipKup = @Sifra_Kup)
  AND (@Sifra_Podg IS NULL OR (p.Tip_Podelba = 'B' AND p.Sifra_Podelba = @Sifra_Podg))
  AND (@Sifra_Gr IS NULL OR (p.Tip_Podelba = 'B' AND g.Sifra_Gr = @Sifra_Gr) OR (p.Tip_Podelba = 'C' AND p.Sifra_Podelba = @Sifra_Gr))
  AND (@Drugo7 IS NULL OR (p.Tip_Podelba = 'A' AND p.Sifra_Podelba = CAST(@Drugo7 AS TEXT)))
ORDER BY p.TipKup, p.Tip_Podelba, p.Sifra_Podelba;
