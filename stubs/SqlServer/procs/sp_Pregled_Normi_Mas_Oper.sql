-- Stand-in for SQL Server: procedure sp_Pregled_Normi_Mas_Oper (a-normpresmtros, MaskNormPresmTros's
-- Pregled button, IzvMatic.PreglNormVidOper): the norms for the costs by operation, sub-operation,
-- kind of machine and work place (NormPresmTros), with their names (Operac, PodOperac, MasinaVid,
-- RabMesta), the condition and the prices per hour and per quantity done.
SELECT n.Sif_Oper, COALESCE(o.ImeOper, '') AS ImeOper, n.Sif_PodOper, COALESCE(po.ImePodOper, '') AS ImePodOper,
       n.Sifra_MasVid, COALESCE(m.ImeMasVid, '') AS ImeMasVid, n.Sif_RabMesto, COALESCE(r.ImeRabMesto, '') AS ImeRabMesto,
       n.Uslovi, n.Sifra_MasVidPrikl, COALESCE(mp.ImeMasVid, '') AS ImeMasVidPrikl, n.CenaPoCas, n.CenaIzvrsenaKolic
FROM NormPresmTros n
LEFT JOIN Operac o ON CAST(o.Sif_Oper AS INTEGER) = n.Sif_Oper
LEFT JOIN PodOperac po ON po.Sif_Oper = n.Sif_Oper AND po.Sif_PodOper = n.Sif_PodOper
LEFT JOIN MasinaVid m ON m.Sifra_MasVid = n.Sifra_MasVid
LEFT JOIN MasinaVid mp ON mp.Sifra_MasVid = n.Sifra_MasVidPrikl
LEFT JOIN RabMesta r ON r.Sif_RabMesto = n.Sif_RabMesto
ORDER BY n.Sif_Oper, n.Sif_PodOper, n.Sifra_MasVid, n.Sif_RabMesto;
