-- Stand-in for SQL Server: procedure SP_ZacuvajGSostav, one material of an article's norm in a
-- group of units (a-gsostav, BazaGSostav.DodatnoNov).
INSERT INTO GSostav (Sif_GrOrg, Sifra_Art, Sifra_Sur, Reden, Kolicina, Za_Kolku)
VALUES (@Sif_GrOrg, @Sifra_Art, @Sifra_sur, @Reden, @Kolicina, @Za_Kolku);
