-- Stand-in for SQL Server: procedure SP_IzmeniKatHier: a changed level of the article hierarchy
-- (the values of SP_ZacuvajKatHier).
UPDATE KatHier SET Ime_KHier = @Ime_KHier, Alt_ImeKHier = @Alt_ImeKHier, Sifra_KHier_Hier = @Sifra_KHier_Hier WHERE Sifra_KHier = @Sifra_KHier;
