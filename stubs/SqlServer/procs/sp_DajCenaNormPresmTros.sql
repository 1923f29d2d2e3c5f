-- Stand-in for SQL Server: procedure sp_DajCenaNormPresmTros @Sif_Oper, @Sif_PodOper, @Sifra_Mas,
-- @Sifra_MasPrikl, @Sifra_Rab, @Uslovi: the cost norm (NormPresmTros, a-normpresmtros) of the
-- operation and sub-operation for the kind of the machine, the worker's workplace (Rabotnik.RabMesto),
-- the conditions and the kind of the fitted machine (none: 0), with its price an hour and its price
-- for the quantity done (MaskRabPoOperReal.DajCena: a-rab-oper-real2).
SELECT n.CenaPoCas, n.CenaIzvrsenaKolic
FROM NormPresmTros n
WHERE n.Sif_Oper = @Sif_Oper AND COALESCE(n.Sif_PodOper, 0) = COALESCE(@Sif_PodOper, 0)
  AND n.Sifra_MasVid = (SELECT m.Sifra_MasVid FROM Masini m WHERE m.Sifra_Mas = TRIM(@Sifra_Mas))
  AND n.Sif_RabMesto = (SELECT CAST(r.RabMesto AS INTEGER) FROM Rabotnik r WHERE r.Sifra_Rab = @Sifra_Rab)
  AND TRIM(COALESCE(n.Uslovi, '')) = TRIM(COALESCE(@Uslovi, ''))
  AND COALESCE(n.Sifra_MasVidPrikl, 0) = COALESCE((SELECT m.Sifra_MasVid FROM Masini m WHERE m.Sifra_Mas = TRIM(@Sifra_MasPrikl)), 0);
