-- Stand-in for SQL Server: procedure sp_IzmeniPopis3 @IDPopis, @Broj_dokK, @Broj_dokV, @Sifra_OE,
-- @Datum (a-zpopis): the count is closed, with the numbers of its shortage and surplus documents.
UPDATE Popis SET Zatvoren = 'D', Broj_dok_k = @Broj_dokK, Broj_dok_v = @Broj_dokV
WHERE IDPopis = @IDPopis AND Sifra_Oe = @Sifra_OE;
