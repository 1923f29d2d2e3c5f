-- Stand-in for SQL Server: procedure sp_BrisiStavr_Site, deletes every item of a material document
-- (unit, type, number) before a change writes them again.
-- @Sifra_Prim and @ImaDodatna (the receiving unit of a transfer's copy and the additional-document
-- flag) need not narrow it: unit, type and number already name one stored document here.
DELETE FROM Stavr WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok);
