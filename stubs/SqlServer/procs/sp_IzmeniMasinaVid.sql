-- Stand-in for SQL Server: procedure sp_IzmeniMasinaVid, a changed kind of machine (BazaMasinaVid).
UPDATE MasinaVid SET ImeMasVid = @ImeMasVid, SkrImeMasVid = @SkrImeMasVid WHERE Sifra_MasVid = @Sifra_MasVid;
