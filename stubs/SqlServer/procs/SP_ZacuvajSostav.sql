-- Stand-in for SQL Server: procedure SP_ZacuvajSostav, one material row of an article's bill of
-- material (BazaSostav.DodatnoNov, after sp_BrisiSostav cleared the old rows).
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku, Sifra_Formula)
VALUES (@Sifra_Art, @Sifra_sur, @Ima_Kolic, @Cena, @Vkcena, @VodeckiArtikal, @KolicZbir, @FiraProc, @Za_Kolku, @Sifra_Formula);
