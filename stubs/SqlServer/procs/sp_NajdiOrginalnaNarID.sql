-- Stand-in for SQL Server: procedure sp_NajdiOrginalnaNarID @Pod_NarID, or @Pod_Sifra_Oe, @Pod_Sifra_Nar,
-- @Pod_Broj_Nar (UnvNarForm.NajdiParametriGlavnaNarOdPodNar; a-podelnar, the orders' confirmation):
-- the original order of the order asked for: for a sub-order split off another (NarPodnar, active)
-- that other order, otherwise the order itself (the program takes an order that is no sub-order as
-- its own original); its NarId, its type's split type (TipNarac.Sifra_Nar_Otkaz, or the type itself
-- when it names none) and the document made from it (Naracki.DokrID).
WITH Pod AS (SELECT COALESCE(CAST(@Pod_NarID AS INTEGER),
                             (SELECT NarID FROM Naracki WHERE Sifra_oe = CAST(@Pod_Sifra_Oe AS INTEGER)
                              AND Sifra_nar = CAST(@Pod_Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Pod_Broj_Nar AS INTEGER))) AS NarID)
SELECT o.NarID AS NarId, COALESCE(t.Sifra_Nar_Otkaz, o.Sifra_nar) AS Sifra_Nar_Otkaz, COALESCE(o.DokrID, 0) AS DokrID
FROM Pod JOIN Naracki o ON o.NarID = COALESCE((SELECT p.NarID_Orig FROM NarPodnar p WHERE p.Aktiven = 'D' AND p.NarID_PodNar = Pod.NarID LIMIT 1), Pod.NarID)
LEFT JOIN TipNarac t ON t.Sifra_Nar = o.Sifra_nar
LIMIT 1;
