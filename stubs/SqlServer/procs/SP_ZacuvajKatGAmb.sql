-- Stand-in for SQL Server: procedure SP_ZacuvajKatGAmb @Sifra_GAmb, @ImeGAmb, @SodrziAmb (BazaGAmbal,
-- a-gambal): stores the new packaging group as typed.
INSERT INTO KatGAmb (Sifra_GAmb, ImeGAmb, SodrziAmb) VALUES (@Sifra_GAmb, @ImeGAmb, @SodrziAmb);
