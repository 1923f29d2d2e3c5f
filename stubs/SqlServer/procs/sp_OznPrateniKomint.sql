-- Stand-in for SQL Server: procedure sp_OznPrateniKomint @Sifra, @KojObj, after the transfer to the
-- other site (PrefDokVoDrFirma / PrefCentrala: the web service took the client): the client is
-- marked as sent, Prenesen taking the site mark the service handed back (as a-komint's own transfer
-- stores it).
UPDATE Komint SET Prenesen = @KojObj WHERE Sifra_Kup = @Sifra;
