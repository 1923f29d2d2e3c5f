-- Stand-in for SQL Server: procedure sp_PodigniMagStavr_OeDokBroj_Ceni @Sifra_OE, @Broj_Dok, @Sifra_Dok
-- (IzvWHM.PreglMaterDok with prices, layout crWHM_MatDokCeni: a-mag_priemizlez "Pecati ceni", a-magstavr's
-- print, the work orders' documents): the warehouse items (MagStavr) of the document of that unit, type
-- and number, as sp_PodigniMagStavr_Oe_Dok_Broj gives them, with the document price and warehouse price
-- of the document's first item (Stavr) of that article and the item's amount at the document price.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       m.Rbr, m.Sifra_Art, k.ImeArt, k.EdMera, m.Kolic, m.Paketi, m.LotBr, m.Lokacija, m.LokacPrima,
       m.Sifra_KatStatus, s.ImeKatStatus, m.RokRed, m.SSCC_Oznaka, m.SpecOzn, k.Nom, k.DeklArt, k.RokTraDen,
       COALESCE(t.DokCena, 0) AS DokCena, COALESCE(t.MagCena, 0) AS MagCena,
       m.Kolic * COALESCE(t.DokCena, 0) AS Iznos
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
     LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
     LEFT JOIN KatStatus s ON s.Sifra_KatStatus = m.Sifra_KatStatus
     LEFT JOIN Stavr t ON t.DokrID = m.DokrID AND t.Sifra_Art = m.Sifra_Art
        AND t.RBr = (SELECT MIN(x.RBr) FROM Stavr x WHERE x.DokrID = m.DokrID AND x.Sifra_Art = m.Sifra_Art)
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY m.Rbr, m.MagStavrID;
