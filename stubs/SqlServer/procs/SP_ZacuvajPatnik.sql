-- Stand-in for SQL Server: procedure SP_ZacuvajPatnik (BazaPatnici): a new sales representative with
-- every value it is sent.
INSERT INTO Patnici (
    Sifra_Pat, ImePat, Adresa, Adresa2, SMesto, Posta, Zemja, Aktiven, Telefon, TelMobil, Fax,
    EMail, LK, Sopst_Mat, ProcNagr, OsnovnaPlata, Sifra_Div, Sifra_TrosM, OE_OS, OE_REK, OE_REP,
    Dali_Man, Kade_Rab, OE_OSB
) VALUES (
    @Sifra_Pat, @ImePat, @Adresa, @Adresa2, @SMesto, @Posta, @Zemja, @Aktiven, @Telefon, @TelMobil,
    @Fax, @EMail, @LK, @Sopst_Mat, @ProcNagr, @OsnovnaPlata, @Sifra_Div, @Sifra_TrosM, @OE_OS,
    @OE_REK, @OE_REP, @Dali_Man, @Kade_Rab, @OE_OSB
);
