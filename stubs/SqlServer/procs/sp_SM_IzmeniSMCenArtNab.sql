-- Stand-in for SQL Server: procedure sp_SM_IzmeniSMCenArtNab, an article's purchase price list
-- changed (a-sm-cenartnab, BazaTenokSMCenArtNab.IzmeniCenGlava).
UPDATE SMCenArtNab SET SMCenArtNab_Ime = @SMCenArtNab_Ime, CenaNab = @CenaNab, Vazi_Od = @Vazi_Od, Vazi_Do = @Vazi_Do, TipRedAkc = @TipRedAkc, Aktiven = @Aktiven, SMCenArtNabGrupenID = @SMCenArtNabGrupenID, Sifra_Kup = @Sifra_Kup,
    RabatProc1 = @RabatProc1, Dod_HierRab1 = @Dod_HierRab1, Dod_HierDob1 = @Dod_HierDob1, Iskaz_Fra1 = @Iskaz_Fra1, SmCenArtNabStaAktiven1 = @SmCenArtNabStaAktiven1,
    RabatProc2 = @RabatProc2, Dod_HierRab2 = @Dod_HierRab2, Dod_HierDob2 = @Dod_HierDob2, Iskaz_Fra2 = @Iskaz_Fra2, SmCenArtNabStaAktiven2 = @SmCenArtNabStaAktiven2,
    RabatProc3 = @RabatProc3, Dod_HierRab3 = @Dod_HierRab3, Dod_HierDob3 = @Dod_HierDob3, Iskaz_Fra3 = @Iskaz_Fra3, SmCenArtNabStaAktiven3 = @SmCenArtNabStaAktiven3,
    RabatProc4 = @RabatProc4, Dod_HierRab4 = @Dod_HierRab4, Dod_HierDob4 = @Dod_HierDob4, Iskaz_Fra4 = @Iskaz_Fra4, SmCenArtNabStaAktiven4 = @SmCenArtNabStaAktiven4,
    RabatProc5 = @RabatProc5, Dod_HierRab5 = @Dod_HierRab5, Dod_HierDob5 = @Dod_HierDob5, Iskaz_Fra5 = @Iskaz_Fra5, SmCenArtNabStaAktiven5 = @SmCenArtNabStaAktiven5,
    KolicDog4 = @KolicDog4, KolicDog5 = @KolicDog5, IznosDog4 = @IznosDog4, IznosDog5 = @IznosDog5
WHERE SMCenArtNabID = @SMCenArtNabID AND Sifra_Art = @Sifra_Art;
