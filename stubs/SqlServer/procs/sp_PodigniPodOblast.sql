-- Stand-in for SQL Server: procedure sp_PodigniPodOblast @Sifra_PodOblast (BazaPodOblast.ParamPodigni):
-- the stored sub-area with its area's name; no row when the code is not stored.
SELECT p.Sifra_PodOblast, p.Ime_PodOblast, p.Sifra_Oblast, o.Ime_Oblast
FROM PodOblast p LEFT JOIN Oblast o ON o.Sifra_Oblast = p.Sifra_Oblast
WHERE (@Sifra_PodOblast IS NULL OR p.Sifra_PodOblast = rtrim(@Sifra_PodOblast));
