-- Stand-in for SQL Server: procedure sp_ZacuvajRabotnik, a new worker (a-rabotnik, BazaRabotnik).
INSERT INTO Rabotnik (Sifra_Rab, ImeRab, Telefon, RabMesto, Adresa, Telefon_Mob, email_adr)
VALUES (@Sifra_Rab, @ImeRab, @Telefon, @RabMesto, @Adresa, @Telefon_Mob, @email_adr);
