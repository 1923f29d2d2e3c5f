-- Stand-in for SQL Server: procedure SP_ZacuvajGrad (BazaGrad, a-grad): a new town.
INSERT INTO Grad (Sifra_Grad, ImeGrad, Oddalecenost, BrZiteli) VALUES (@Sifra_Grad, @ImeGrad, @Oddalecenost, @BrZiteli);
