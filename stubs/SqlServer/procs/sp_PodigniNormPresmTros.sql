-- Stand-in for SQL Server: procedure sp_PodigniNormPresmTros, the cost norm of an operation and
-- sub-operation with a kind of machine, a workplace, conditions and a kind of fitted machine
-- (a-normpresmtros, BazaNormPresmTros); no row when it is not stored.
SELECT Sif_Oper, Sif_PodOper, Sifra_MasVid, Sif_RabMesto, Uslovi, Sifra_MasVidPrikl, CenaPoCas, CenaIzvrsenaKolic
FROM NormPresmTros WHERE Sif_Oper = @Sif_Oper AND Sif_PodOper = @Sif_PodOper AND Sifra_MasVid = @Sifra_MasVid AND Sif_RabMesto = @Sif_RabMesto
  AND Uslovi = @Uslovi AND COALESCE(Sifra_MasVidPrikl, 0) = COALESCE(@Sifra_MasVidPrikl, 0);
