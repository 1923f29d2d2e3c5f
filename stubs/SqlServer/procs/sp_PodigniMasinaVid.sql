-- Stand-in for SQL Server: procedure sp_PodigniMasinaVid, a kind of machine by its code (BazaMasinaVid).
SELECT Sifra_MasVid, ImeMasVid, SkrImeMasVid FROM MasinaVid WHERE Sifra_MasVid = @Sifra_MasVid;
