-- Stand-in for SQL Server: procedure sp_KontrolenList_Priem @Sifra_OE, @Broj_Dok, @Sifra_Dok,
-- @Imadodatna (a-pec_paklista, IzvMater.PakingLista; the control list of a receipt): the document's
-- warehouse items by article, lot and location, with packages and quantity and the article's name,
-- unit and weight per unit.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.SSCC_Oznaka,
       SUM(m.Paketi) AS Paketi, SUM(m.Kolic) AS Kolic, SUM(m.Kolic) * COALESCE(k.tezina, 0) AS Tezina
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
GROUP BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.SSCC_Oznaka, k.tezina
ORDER BY MIN(m.Rbr), m.Sifra_Art;
