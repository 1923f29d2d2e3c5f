-- Stand-in for SQL Server: procedure SP_ZacuvajKatAmb (BazaAmbal, a-ambal): a new packaging.
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Sifra_GAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES (@Sifra_Amb, @ImeAmb, @SodrziArt, @VoGAmb, @Sifra_GAmb, @Povratna, @DaliPlastika, @Tezina_Amb);
