-- Stand-in for SQL Server: procedure sp_BrisiNormPresmTros, a cost norm by its six key fields
-- (a-normpresmtros, BazaNormPresmTros).
DELETE FROM NormPresmTros WHERE Sif_Oper = @Sif_Oper AND Sif_PodOper = @Sif_PodOper AND Sifra_MasVid = @Sifra_MasVid AND Sif_RabMesto = @Sif_RabMesto
  AND Uslovi = @Uslovi AND COALESCE(Sifra_MasVidPrikl, 0) = COALESCE(@Sifra_MasVidPrikl, 0);
