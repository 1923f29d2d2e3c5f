-- Stand-in for SQL Server: procedure sp_PodigniTarifa @sifra_tar, a tariff typed on a document's
-- item (the document screens' txtDSifTar): its rate ProcOsn from Tarifi; no row for an unknown code
-- (the screens keep the rate they show).
SELECT Sifra_Tar, ImeTar, COALESCE(ProcOsn, 0) AS ProcOsn FROM Tarifi WHERE Sifra_Tar = @sifra_tar;
