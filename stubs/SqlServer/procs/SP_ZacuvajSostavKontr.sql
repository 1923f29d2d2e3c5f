-- Stand-in for SQL Server: procedure SP_ZacuvajSostavKontr, one material row of a recipe
-- (BazaSostavKontr.DodatnoNov, after sp_BrisiSostavKontr cleared the old rows).
INSERT INTO SostavKontr (Sifra_Art, KontrSer, Sifra_Sur, Ima_Kolic, VodeckiArtikal, Za_Kolku, Datum_Sostav)
VALUES (@Sifra_Art, @KontrSer, @Sifra_sur, @Ima_Kolic, @VodeckiArtikal, @Za_Kolku, @Datum_Sostav);
