-- Stand-in for SQL Server: procedure sp_BrisiMasinaVid, a kind of machine deleted (BazaMasinaVid).
DELETE FROM MasinaVid WHERE Sifra_MasVid = @Sifra_MasVid;
