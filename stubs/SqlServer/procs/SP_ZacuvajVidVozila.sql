-- Stand-in for SQL Server: procedure SP_ZacuvajVidVozila, a new kind of transport (a-vnes_vidvozila).
INSERT INTO VidVozila (Sifra_Vid_Voz, Ime_Vid_Voz) VALUES (rtrim(@Sifra_Vid_Voz), @Ime_Vid_Voz);
