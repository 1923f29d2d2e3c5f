-- Stand-in for SQL Server: procedure SP_IzmeniTarifa @Sifra_Tar, @ImeTar, @ProcOsn: a changed tariff.
UPDATE Tarifi SET ImeTar = @ImeTar, ProcOsn = @ProcOsn WHERE Sifra_Tar = @Sifra_Tar;
