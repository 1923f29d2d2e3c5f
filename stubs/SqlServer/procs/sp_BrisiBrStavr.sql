-- Stand-in for SQL Server: procedure sp_BrisiBrStavr @Sifra_oe, @Sifra_dok, @Broj_Dok, @Sifra_Prim,
-- @Imadodatna (BazaDokr.BrisiImaseSB, a-matdok with Konfig sorandbrstavr D: a document changed or
-- deleted): the serial numbers of the document so keyed (BrStavr by its Dokr) go, to be written
-- again on a change.
DELETE FROM BrStavr WHERE DokrId IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok
    AND Broj_dok = @Broj_Dok AND IFNULL(CAST(Sifra_Prim AS INT), 0) = IFNULL(CAST(@Sifra_Prim AS INT), 0));
