-- Stand-in for SQL Server: procedure SP_ZacuvajRPopis (a-rpopis): one processed line of a count,
-- an article's counted and book quantity at its price.
INSERT INTO RPopis (IDPopis, Sifra_art, Popis, KnigSost, Cena, DanCena, POsn, Sifra_Tar, KontrSer, Sifra_Boja, Sifra_Velic)
VALUES (@IDPopis, @Sifra_art, @Popis, @KnigSost, @Cena, @DanCena, @Posn, @Sifra_Tar, @KontrSer, @Sifra_Boja, @Sifra_Velic);
