-- Stand-in for SQL Server: procedure sp_IzmeniRabotnik, a worker changed (a-rabotnik, BazaRabotnik).
UPDATE Rabotnik SET ImeRab = @ImeRab, Telefon = @Telefon, RabMesto = @RabMesto, Adresa = @Adresa,
    Telefon_Mob = @Telefon_Mob, email_adr = @email_adr
WHERE Sifra_Rab = @Sifra_Rab;
