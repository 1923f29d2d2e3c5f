-- Stand-in for SQL Server: procedure sp_IzmeniNormPresmTros, the two prices of a stored cost norm
-- found by its six key fields (a-normpresmtros, BazaNormPresmTros.ParamIzm).
UPDATE NormPresmTros SET CenaPoCas = @CenaPoCas, CenaIzvrsenaKolic = @CenaIzvrsenaKolic
WHERE Sif_Oper = @Sif_Oper AND Sif_PodOper = @Sif_PodOper AND Sifra_MasVid = @Sifra_MasVid AND Sif_RabMesto = @Sif_RabMesto
  AND Uslovi = @Uslovi AND COALESCE(Sifra_MasVidPrikl, 0) = COALESCE(@Sifra_MasVidPrikl, 0);
