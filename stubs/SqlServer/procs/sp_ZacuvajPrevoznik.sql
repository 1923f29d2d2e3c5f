-- Stand-in for SQL Server: procedure sp_ZacuvajPrevoznik (BazaPrevoznik, a-prevoznik): a new carrier.
INSERT INTO Prevoznik (Sifra_Prev, ImePrev, Adresa, SMesto, Posta, Telefon, Sifra_Kup, Kto, Sifra_Nal, Sifra_OE, Vozilo, Registracija, Opis, VidVozilo, Identif_Br)
VALUES (@Sifra_Prev, @ImePrev, @Adresa, @SMesto, @Posta, @Telefon, @Sifra_Kup, @Kto, @Sifra_Nal, @Sifra_OE, @Vozilo, @Registracija, @Opis, @VidVozilo, @Identif_Br);
