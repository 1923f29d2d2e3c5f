-- Stand-in for SQL Server: procedure sp_ZacuvajMagStavrOdStavr @DokrId, @DokrIdPrima, @Sifra_Oe,
-- @Sifra_Dok, @Broj_Dok, @Sifra_Prim (BazaDokr.DodatnoNovParal, a-matdok with Konfig dalistil D saving
-- a transfer, a type of Sifra_Za 3: after its receiving document @DokrIdPrima, keyed as that document
-- is, unit @Sifra_Oe the receiving one, @Sifra_Prim the sending one): the receiving document's stock
-- lines (MagStavr, in 'V' to unit @Sifra_Oe) made from the items of the sending document @DokrId
-- (Stavr), one line an item, unless the receiving document has stock lines already.
-- @Sifra_Dok, @Broj_Dok, @Sifra_Prim: the receiving document's key, which @DokrIdPrima already names.
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, WHMSys, Sifra_Oe_WHM)
SELECT @DokrIdPrima, s.RBr, CAST(@Sifra_Oe AS INTEGER), 'V', s.Sifra_Art, abs(s.Kolic), 0, '', '', '', CAST(@Sifra_Oe AS INTEGER)
FROM Stavr s
WHERE s.DokrID = @DokrId
  AND NOT EXISTS (SELECT 1 FROM MagStavr m WHERE m.DokrID = @DokrIdPrima);
