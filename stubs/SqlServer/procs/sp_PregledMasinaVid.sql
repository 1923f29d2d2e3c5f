-- Stand-in for SQL Server: procedure sp_PregledMasinaVid (a-vid-mas, MaskMasinaVid's Pregled button,
-- IzvMatic.PreglMasinaVid): the kinds of machines (MasinaVid), the kind @Sifra_MasVid or all, by code.
SELECT Sifra_MasVid, ImeMasVid, SkrImeMasVid FROM MasinaVid
WHERE @Sifra_MasVid IS NULL OR Sifra_MasVid = CAST(@Sifra_MasVid AS INTEGER)
ORDER BY Sifra_MasVid;
