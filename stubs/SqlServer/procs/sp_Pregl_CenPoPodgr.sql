-- Stand-in for SQL Server: procedure sp_Pregl_CenPoPodgr @TipKup_Od, @TipKup_Do, @Podelba_Od,
-- @Podelba_Do, @Sifra_Gr, @Marza_Od, @Marza_Do, @Tip_Podr (IzvMatic.AvtoCenPodgr, a-cen_popodg):
-- the subgroups' discounts per client type (a-cenpodgr, CenPoPodgr kind P of a type of TipKomint)
-- in the ranges of types and subgroups, of a group and with the discount from/to, by type then
-- subgroup. @Tip_Podr changes nothing: the program always sends 'TS', this order (type, subgroup).
SELECT p.TipKup, t.ImeTip, p.Sifra_Podelba AS Sifra_Podg, g.Ime_Podg, g.Sifra_Gr, r.Ime_Gr,
       p.Uces, IFNULL(p.Uces2, 0) AS Uces2, IFNULL(p.Cena, 0) AS Cena
FROM CenPoPodgr p JOIN TipKomint t ON t.Sifra_Tip = p.TipKup
LEFT JOIN Podgrupi g ON g.Sifra_Podg = p.Sifra_Podelba LEFT JOIN Grupi r ON r.Sifra_Gr = g.Sifra_Gr
WHERE p.Tip_Podelba = 'P'
  AND (@TipKup_Od IS NULL OR p.TipKup >= @TipKup_Od) AND (@TipKup_Do IS NULL OR p.TipKup <= @TipKup_Do)
  AND (@Podelba_Od IS NULL OR p.Sifra_Podelba >= @Podelba_Od) AND (@Podelba_Do IS NULL OR p.Sifra_Podelba <= @Podelba_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
  AND (@Marza_Od IS NULL OR p.Uces >= @Marza_Od) AND (@Marza_Do IS NULL OR p.Uces <= @Marza_Do)
ORDER BY p.TipKup, p.Sifra_Podelba;
