-- Stand-in for SQL Server: procedure SP_IzmeniKatGAmb @Sifra_GAmb, @ImeGAmb, @SodrziAmb (BazaGAmbal,
-- a-gambal): the packaging group of that code takes the values typed.
UPDATE KatGAmb SET ImeGAmb = @ImeGAmb, SodrziAmb = @SodrziAmb WHERE Sifra_GAmb = @Sifra_GAmb;
