-- Stand-in for SQL Server: procedure sp_SM_ZacuvajSMCenArtNab, a new purchase price list of an
-- article (a-sm-cenartnab, BazaTenokSMCenArtNab.ZacuvajCenGlava): its new id in @SMCenArtNabID.
INSERT INTO SMCenArtNab (Sifra_Art, SMCenArtNab_Ime, CenaNab, Vazi_Od, Vazi_Do, TipRedAkc, Aktiven, SMCenArtNabGrupenID, Sifra_Kup,
    RabatProc1, Dod_HierRab1, Dod_HierDob1, Iskaz_Fra1, SmCenArtNabStaAktiven1,
    RabatProc2, Dod_HierRab2, Dod_HierDob2, Iskaz_Fra2, SmCenArtNabStaAktiven2,
    RabatProc3, Dod_HierRab3, Dod_HierDob3, Iskaz_Fra3, SmCenArtNabStaAktiven3,
    RabatProc4, Dod_HierRab4, Dod_HierDob4, Iskaz_Fra4, SmCenArtNabStaAktiven4,
    RabatProc5, Dod_HierRab5, Dod_HierDob5, Iskaz_Fra5, SmCenArtNabStaAktiven5,
    KolicDog4, KolicDog5, IznosDog4, IznosDog5)
VALUES (@Sifra_Art, @SMCenArtNab_Ime, @CenaNab, @Vazi_Od, @Vazi_Do, @TipRedAkc, @Aktiven, @SMCenArtNabGrupenID, @Sifra_Kup,
    @RabatProc1, @Dod_HierRab1, @Dod_HierDob1, @Iskaz_Fra1, @SmCenArtNabStaAktiven1,
    @RabatProc2, @Dod_HierRab2, @Dod_HierDob2, @Iskaz_Fra2, @SmCenArtNabStaAktiven2,
    @RabatProc3, @Dod_HierRab3, @Dod_HierDob3, @Iskaz_Fra3, @SmCenArtNabStaAktiven3,
    @RabatProc4, @Dod_HierRab4, @Dod_HierDob4, @Iskaz_Fra4, @SmCenArtNabStaAktiven4,
    @RabatProc5, @Dod_HierRab5, @Dod_HierDob5, @Iskaz_Fra5, @SmCenArtNabStaAktiven5,
    @KolicDog4, @KolicDog5, @IznosDog4, @IznosDog5);
SELECT last_insert_rowid() AS SMCenArtNabID;
