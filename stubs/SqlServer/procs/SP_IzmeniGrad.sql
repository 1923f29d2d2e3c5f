-- Stand-in for SQL Server: procedure SP_IzmeniGrad (BazaGrad, a-grad): a changed town.
UPDATE Grad SET ImeGrad = @ImeGrad, Oddalecenost = @Oddalecenost, BrZiteli = @BrZiteli WHERE Sifra_Grad = @Sifra_Grad;
