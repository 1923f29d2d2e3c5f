-- Stand-in for SQL Server: procedure sp_OznPrateniKObjekti @Sifra, @KojObj, after the transfer of the
-- trading objects to the other site (PrefDokVoDrFirma / PrefCentrala PratiKObjekti): @Sifra is the
-- client's code followed by the object's number in three digits (000001 and 2: '000001002'); the
-- object is marked as sent, Prenesen taking the site mark the service handed back.
UPDATE KObj SET Prenesen = @KojObj WHERE Sifra_Kup || printf('%03d', Sifra_Obj) = @Sifra;
