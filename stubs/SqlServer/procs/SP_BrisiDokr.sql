-- Stand-in for SQL Server: procedure SP_BrisiDokr, deletes a material document (unit, type, number)
-- with its items.
-- @Sifra_Prim and @ImaDodatna (the receiving unit of a transfer's copy and the additional-document
-- flag) need not narrow it: unit, type and number already name one stored document here.
DELETE FROM Stavr WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok);
DELETE FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok;
