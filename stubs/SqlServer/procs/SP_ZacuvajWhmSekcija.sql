-- Stand-in for SQL Server: procedure SP_ZacuvajWhmSekcija, a new section from the detail editor
-- (MaskWhmSekcija, BazaWhmSekcija: name, barcode, description, active and the dimension limits).
INSERT INTO WhmSekcija (Sifra_Oe, Solsalix_ID, Solsalix_Ime, Solsalix_BarKod, Solsalix_Opis, Solsalix_Aktiven,
    Sect_X_Max, Sect_X_Min, Sect_Y_Max, Sect_Y_Min, Sect_Z_Max, Sect_Z_Min, Sect_W_Max, Sect_W_Min)
VALUES (@Sifra_Oe, @Solsalix_ID, @Solsalix_Ime, @Solsalix_BarKod, @Solsalix_Opis, @Solsalix_Aktiven,
    @Sect_X_Max, @Sect_X_Min, @Sect_Y_Max, @Sect_Y_Min, @Sect_Z_Max, @Sect_Z_Min, @Sect_W_Max, @Sect_W_Min);
