-- Stand-in for SQL Server: procedure SP_ZacuvajGrupa @Sifra_Gr, @Ime_Gr, @Sifra_PodOblast,
-- @Kto_Anal_Grp: a new group of articles.
INSERT INTO Grupi (Sifra_Gr, Ime_Gr, Sifra_PodOblast, Kto_Anal_Grp) VALUES (@Sifra_Gr, @Ime_Gr, @Sifra_PodOblast, @Kto_Anal_Grp);
