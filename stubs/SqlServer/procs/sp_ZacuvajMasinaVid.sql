-- Stand-in for SQL Server: procedure sp_ZacuvajMasinaVid, a new kind of machine (BazaMasinaVid).
INSERT INTO MasinaVid (Sifra_MasVid, ImeMasVid, SkrImeMasVid) VALUES (@Sifra_MasVid, @ImeMasVid, @SkrImeMasVid);
