-- Stand-in for SQL Server: procedure sp_Stavi_StatusDok @Sifra_OE, @Sifra_Dok, @Broj_Dok, @Dokr_Stat
-- (ObrStatFra.DokZaSpremanje): 'K' closes a document for delivery, 'R' opens it again.
UPDATE Dokr SET Dokr_Stat = @Dokr_Stat
WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_dok = CAST(@Broj_Dok AS INTEGER);
