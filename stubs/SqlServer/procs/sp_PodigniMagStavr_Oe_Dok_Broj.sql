-- Stand-in for SQL Server: procedure sp_PodigniMagStavr_Oe_Dok_Broj @Sifra_OE, @Broj_Dok, @Sifra_Dok
-- (a-mag_priemizlez and a-mag_promlokstatus, IzvWHM.PreglMaterDok): the warehouse items of the
-- document of that unit, type and number, with the article's name and unit, in their order; the
-- labels by serial numbers (a-pecetik_serbr, PecEtik) also read the item's SpecOzn and the article's
-- barcode, declaration and shelf life. Not read: @PecEtik (always 'D') and @Rbr (one item), sent
-- only by the GS1 document labels (PecEtikGS1, a-mag_priemizlez under firm mask GS1_128), which also
-- read the GS1 code columns (GS1, GS1zagradi) this stand-in does not build.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       m.Rbr, m.Sifra_Art, k.ImeArt, k.EdMera, m.Kolic, m.Paketi, m.LotBr, m.Lokacija, m.LokacPrima,
       m.Sifra_KatStatus, s.ImeKatStatus, m.RokRed, m.SSCC_Oznaka, m.SpecOzn, k.Nom, k.DeklArt, k.RokTraDen
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
     LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
     LEFT JOIN KatStatus s ON s.Sifra_KatStatus = m.Sifra_KatStatus
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY m.Rbr, m.MagStavrID;
