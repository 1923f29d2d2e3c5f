-- Stand-in for SQL Server: procedure SP_IzmeniKatAmb (BazaAmbal, a-ambal): a changed packaging.
UPDATE KatAmb SET ImeAmb = @ImeAmb, SodrziArt = @SodrziArt, VoGAmb = @VoGAmb, Sifra_GAmb = @Sifra_GAmb, Povratna = @Povratna, DaliPlastika = @DaliPlastika, Tezina_Amb = @Tezina_Amb WHERE Sifra_Amb = @Sifra_Amb;
