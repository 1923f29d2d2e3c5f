-- Stand-in for SQL Server: procedure sp_IzmeniPodOblast: a changed sub-area (the values of
-- sp_ZacuvajPodOblast).
UPDATE PodOblast SET Ime_PodOblast = @Ime_PodOblast, Sifra_Oblast = @Sifra_Oblast WHERE Sifra_PodOblast = @Sifra_PodOblast;
