-- Stand-in for SQL Server: procedure SP_BrisiDokr, deletes a material document (unit, type, number)
-- with its items.
-- @Sifra_Prim, @Imadodatna: the rest of the key; here unit, type and number name one document
-- (SP_ZacuvajDokr gives a taken number the next free one).
DELETE FROM Stavr WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok);
DELETE FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok;
