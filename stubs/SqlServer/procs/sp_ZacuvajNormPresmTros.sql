-- Stand-in for SQL Server: procedure sp_ZacuvajNormPresmTros, a new cost norm (a-normpresmtros,
-- BazaNormPresmTros.DodatnoNov).
INSERT INTO NormPresmTros (Sif_Oper, Sif_PodOper, Sifra_MasVid, Sif_RabMesto, Uslovi, Sifra_MasVidPrikl, CenaPoCas, CenaIzvrsenaKolic)
VALUES (@Sif_Oper, @Sif_PodOper, @Sifra_MasVid, @Sif_RabMesto, @Uslovi, @Sifra_MasVidPrikl, @CenaPoCas, @CenaIzvrsenaKolic);
