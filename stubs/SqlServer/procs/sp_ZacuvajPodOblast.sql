-- Stand-in for SQL Server: procedure sp_ZacuvajPodOblast (BazaPodOblast.ParamOpst, a-podoblast): a new
-- sub-area of articles under its area.
INSERT INTO PodOblast (Sifra_PodOblast, Ime_PodOblast, Sifra_Oblast) VALUES (@Sifra_PodOblast, @Ime_PodOblast, @Sifra_Oblast);
