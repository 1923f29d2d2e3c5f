-- Stand-in for SQL Server: procedure SP_ZacuvajSostavPelveLin @Sifra_Art, @Sifra_Boja, @Sifra_sur,
-- @Sifra_Boja_Sur, @Kolic, @Oznaka_Boja (a-sostav-t, BazaPelveLinSostav.DodatnoNov: one call a row):
-- stores one material of article @Sifra_Art's bill of material in colour @Sifra_Boja (SostavPelveLin).
INSERT INTO SostavPelveLin (Sifra_Art, Sifra_Boja, Sifra_Sur, Sifra_Boja_Sur, Kolic, Oznaka_Boja)
VALUES (@Sifra_Art, @Sifra_Boja, @Sifra_sur, @Sifra_Boja_Sur, @Kolic, @Oznaka_Boja);
