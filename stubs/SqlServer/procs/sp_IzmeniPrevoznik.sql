-- Stand-in for SQL Server: procedure sp_IzmeniPrevoznik (BazaPrevoznik, a-prevoznik): a changed carrier.
UPDATE Prevoznik SET ImePrev = @ImePrev, Adresa = @Adresa, SMesto = @SMesto, Posta = @Posta, Telefon = @Telefon, Sifra_Kup = @Sifra_Kup, Kto = @Kto,
    Sifra_Nal = @Sifra_Nal, Sifra_OE = @Sifra_OE, Vozilo = @Vozilo, Registracija = @Registracija, Opis = @Opis, VidVozilo = @VidVozilo, Identif_Br = @Identif_Br
WHERE Sifra_Prev = @Sifra_Prev;
