-- Stand-in for SQL Server: procedure sp_Stavi_Prevoznik @Sifra_OE, @Sifra_Dok, @Broj_Dok, @Sifra_Prev
-- (ObrStatFra.DokZaSpremanje): the carrier of a document (NULL takes it off).
UPDATE Dokr SET Sifra_Prev = @Sifra_Prev
WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_dok = CAST(@Broj_Dok AS INTEGER);
