-- Stand-in for SQL Server: procedure sp_IzmeniWhmSekcija, a section changed in the detail editor
-- (MaskWhmSekcija, BazaWhmSekcija).
UPDATE WhmSekcija SET Solsalix_Ime = @Solsalix_Ime, Solsalix_BarKod = @Solsalix_BarKod, Solsalix_Opis = @Solsalix_Opis,
    Solsalix_Aktiven = @Solsalix_Aktiven, Sect_X_Max = @Sect_X_Max, Sect_X_Min = @Sect_X_Min, Sect_Y_Max = @Sect_Y_Max,
    Sect_Y_Min = @Sect_Y_Min, Sect_Z_Max = @Sect_Z_Max, Sect_Z_Min = @Sect_Z_Min, Sect_W_Max = @Sect_W_Max, Sect_W_Min = @Sect_W_Min
WHERE Sifra_Oe = @Sifra_Oe AND Solsalix_ID = @Solsalix_ID;
