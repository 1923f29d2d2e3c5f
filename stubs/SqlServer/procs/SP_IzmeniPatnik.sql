-- Stand-in for SQL Server: procedure SP_IzmeniPatnik: a changed sales representative (the values of
-- SP_ZacuvajPatnik).
UPDATE Patnici SET
    ImePat = @ImePat, Adresa = @Adresa, Adresa2 = @Adresa2, SMesto = @SMesto, Posta = @Posta,
    Zemja = @Zemja, Aktiven = @Aktiven, Telefon = @Telefon, TelMobil = @TelMobil, Fax = @Fax,
    EMail = @EMail, LK = @LK, Sopst_Mat = @Sopst_Mat, ProcNagr = @ProcNagr,
    OsnovnaPlata = @OsnovnaPlata, Sifra_Div = @Sifra_Div, Sifra_TrosM = @Sifra_TrosM,
    OE_OS = @OE_OS, OE_REK = @OE_REK, OE_REP = @OE_REP, Dali_Man = @Dali_Man, Kade_Rab = @Kade_Rab,
    OE_OSB = @OE_OSB
WHERE Sifra_Pat = @Sifra_Pat;
