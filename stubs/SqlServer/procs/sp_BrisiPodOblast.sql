-- Stand-in for SQL Server: procedure sp_BrisiPodOblast @Sifra_PodOblast: the sub-area deleted.
DELETE FROM PodOblast WHERE Sifra_PodOblast = @Sifra_PodOblast;
