-- Stand-in for SQL Server: procedure SP_ZacuvajKatHier (BazaKatHier.ParamOpst, a-kathier): a new
-- level of the article hierarchy under its parent.
INSERT INTO KatHier (Sifra_KHier, Ime_KHier, Alt_ImeKHier, Sifra_KHier_Hier) VALUES (@Sifra_KHier, @Ime_KHier, @Alt_ImeKHier, @Sifra_KHier_Hier);
