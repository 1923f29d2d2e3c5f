-- Stand-in for SQL Server: procedure sp_IzmeniOblast (a-oblast): an area changed.
UPDATE Oblast SET Ime_Oblast = @Ime_Oblast, Sifra_Asort = CAST(@Sifra_Asort AS INTEGER) WHERE Sifra_Oblast = CAST(@Sifra_Oblast AS INTEGER);
