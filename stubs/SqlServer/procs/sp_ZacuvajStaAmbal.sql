-- Stand-in for SQL Server: procedure sp_ZacuvajStaAmbal (BazaDokr's packaging lines, a-popis_amb): one
-- packaging line of the saved document @DokrId, kept as an item of the document under the packaging's
-- code (as the stand-in keeps packaging moves), quantity @Kolic.
-- @Sifra_GAmb: BazaDokr always sends NULL. @So_GAmb: the line's group-packaging mark, which an item
-- has no place for (SP_PodigniStaAmbal gives none).
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, CAST(d.Sifra_dok AS TEXT), d.Broj_dok,
       (SELECT IFNULL(MAX(x.RBr), 0) + 1 FROM Stavr x WHERE x.DokrID = d.DokrID), d.Datum_dok, @Sifra_Amb, d.Sifra_Kup, d.VlIzl,
       CAST(@Kolic AS REAL), 0, 0, 0, 0, 0, d.DanDokCena
FROM Dokr d WHERE d.DokrID = @DokrId;
