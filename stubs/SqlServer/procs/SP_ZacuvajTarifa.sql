-- Stand-in for SQL Server: procedure SP_ZacuvajTarifa @Sifra_Tar, @ImeTar, @ProcOsn: a new tariff.
INSERT INTO Tarifi (Sifra_Tar, ImeTar, ProcOsn) VALUES (@Sifra_Tar, @ImeTar, @ProcOsn);
