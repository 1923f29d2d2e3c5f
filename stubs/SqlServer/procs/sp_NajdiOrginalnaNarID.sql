-- Stand-in for SQL Server: procedure sp_NajdiOrginalnaNarID @Pod_NarID, or @Pod_Sifra_Oe, @Pod_Sifra_Nar,
-- @Pod_Broj_Nar (UnvNarForm.NajdiParametriGlavnaNarOdPodNar; a-podelnar, the orders' confirmation):
-- for a sub-order split off another (NarPodnar, active), the original order's NarId, its type's
-- cancelling type (TipNarac.Sifra_Nar_Otkaz) and the document made from it (Naracki.DokrID); no row
-- for an order that is no sub-order.
SELECT o.NarID AS NarId, COALESCE(t.Sifra_Nar_Otkaz, 0) AS Sifra_Nar_Otkaz, COALESCE(o.DokrID, 0) AS DokrID
FROM NarPodnar p
JOIN Naracki o ON o.NarID = p.NarID_Orig
LEFT JOIN TipNarac t ON t.Sifra_Nar = o.Sifra_nar
WHERE p.Aktiven = 'D'
  AND p.NarID_PodNar = COALESCE(CAST(@Pod_NarID AS INTEGER),
                                (SELECT NarID FROM Naracki WHERE Sifra_oe = CAST(@Pod_Sifra_Oe AS INTEGER)
                                 AND Sifra_nar = CAST(@Pod_Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Pod_Broj_Nar AS INTEGER)))
LIMIT 1;
