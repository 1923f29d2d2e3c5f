-- Stand-in for SQL Server: procedure sp_PregledAvtKont (IzvFin.PrAvtKont, the list of the automatic
-- accounting rules printed from MaskAvtKont a-avtkont): every rule (AvtKont) with the names of its
-- group of units, of the receiving group, of its journal type and of its account; by group of
-- units, document group and order.
SELECT a.Sif_GrOrg AS Sif_GrOrg, COALESCE(g.Ime_GrOrg, '') AS Ime_GrOrg, a.Sif_GrDok AS Sif_GrDok,
       a.Sif_GrOrg_Prima AS Sif_GrOrg_Prima, COALESCE(p.Ime_GrOrg, '') AS Ime_GrOrg_Prima, a.Rbr AS Rbr,
       a.Sifra_Nal AS Sifra_Nal, COALESCE(t.ImeNal, '') AS ImeNal, a.Kto_Anal AS Kto_Anal, COALESCE(n.ImeAnal, '') AS ImeAnal,
       a.DP AS DP, a.KojIznos AS KojIznos, a.Plus_Minus AS Plus_Minus, a.POsn AS POsn, a.Kumul AS Kumul, a.Kto_OdDok AS Kto_OdDok
FROM AvtKont a
LEFT JOIN GrOrg g ON g.Sif_GrOrg = a.Sif_GrOrg
LEFT JOIN GrOrg p ON p.Sif_GrOrg = a.Sif_GrOrg_Prima
LEFT JOIN TipNal t ON CAST(t.Sifra_Nal AS INTEGER) = a.Sifra_Nal
LEFT JOIN Anal n ON n.Kto_Anal = a.Kto_Anal
ORDER BY a.Sif_GrOrg, a.Sif_GrDok, a.Rbr;
