-- Stand-in for SQL Server: procedure SP_Daj_1Cena_Dok @sifra_oe, @sifra_dok, @broj_dok, @DokCena OUTPUT
-- (UnvMater.DajEdnaCenaDok_CUDNA; printing a document of type 6 or 96 on the fiscal printer with
-- Konfig FiscTrs D or M, IzvFiscPrn: the retail price is asked for, proposing this one): the price
-- of the document's first item (Stavr.DokCena), 0 when it has none.
SELECT COALESCE((SELECT s.DokCena FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
                 WHERE d.Sifra_oe = CAST(@sifra_oe AS INTEGER) AND d.Sifra_dok = CAST(@sifra_dok AS INTEGER)
                   AND d.Broj_dok = CAST(@broj_dok AS INTEGER)
                 ORDER BY s.RBr LIMIT 1), 0) AS DokCena;
