-- Stand-in for SQL Server: procedure sp_SM_ZacuvajSMCenDob_Sta, one group's discounts of a
-- supplier's price list (a-sm-cendob, BazaTenokSMCenDob.ZacuvajCenStavki).
INSERT INTO SMCenDob_Sta (SMCenDobID, Sifra_Kup, Broj_PresmGrupa, Sifra_Plak,
    RabatProc1, Dod_HierRab1, Dod_HierDob1, Iskaz_Fra1, SmCenDobStaAktiven1,
    RabatProc2, Dod_HierRab2, Dod_HierDob2, Iskaz_Fra2, SmCenDobStaAktiven2,
    RabatProc3, Dod_HierRab3, Dod_HierDob3, Iskaz_Fra3, SmCenDobStaAktiven3,
    RabatProc4, Dod_HierRab4, Dod_HierDob4, Iskaz_Fra4, SmCenDobStaAktiven4,
    RabatProc5, Dod_HierRab5, Dod_HierDob5, Iskaz_Fra5, SmCenDobStaAktiven5)
VALUES (@SMCenDobID, @Sifra_Kup, @Broj_PresmGrupa, @Sifra_Plak,
    @RabatProc1, @Dod_HierRab1, @Dod_HierDob1, @Iskaz_Fra1, @SmCenDobStaAktiven1,
    @RabatProc2, @Dod_HierRab2, @Dod_HierDob2, @Iskaz_Fra2, @SmCenDobStaAktiven2,
    @RabatProc3, @Dod_HierRab3, @Dod_HierDob3, @Iskaz_Fra3, @SmCenDobStaAktiven3,
    @RabatProc4, @Dod_HierRab4, @Dod_HierDob4, @Iskaz_Fra4, @SmCenDobStaAktiven4,
    @RabatProc5, @Dod_HierRab5, @Dod_HierDob5, @Iskaz_Fra5, @SmCenDobStaAktiven5);
