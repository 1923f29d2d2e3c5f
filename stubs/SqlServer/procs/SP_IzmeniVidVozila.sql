-- Stand-in for SQL Server: procedure SP_IzmeniVidVozila, a changed kind of transport (a-vnes_vidvozila).
UPDATE VidVozila SET Ime_Vid_Voz = @Ime_Vid_Voz WHERE Sifra_Vid_Voz = rtrim(@Sifra_Vid_Voz);
