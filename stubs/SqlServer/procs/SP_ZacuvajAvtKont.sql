-- Stand-in for SQL Server: procedure SP_ZacuvajAvtKont (BazaAvtKont.DodatnoNov, a-avtkont): one
-- automatic accounting rule of a group of units and document group (and receiving group, NULL for
-- none) at its place @Rbr, as sp_PodigniAvtKont reads it back.
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Sif_GrOrg_Prima, Rbr, Sifra_Nal, Kto_Anal, DP, Kumul, FillRazl, POsn, KojIznos,
    Plus_Minus, OrgEd_OdPrima, Kto_OdDok, Knizi_VoOE, Po_Art_Kto)
VALUES (@Sif_GrOrg, @Sif_GrDok, @Sif_GrOrg_Prima, @Rbr, @Sifra_Nal, @Kto_Anal, @DP, @Kumul, @FillRazl, @POsn, @KojIznos,
    @Plus_Minus, @OrgEd_OdPrima, @Kto_OdDok, @Knizi_VoOE, @Po_Art_Kto);
