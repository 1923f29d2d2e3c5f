-- Stand-in for SQL Server: procedure sp_PodigniPerCenCeniRedov @Sifra_TipC, @Datum_Od, the lines of a list
-- of fixed prices (BazaPerCenCeniRedov.PodigniDodatno): the article, its new and purchase price, the
-- catalogue's retail (StCena) and purchase (Nabavna) price and the tariff's rate.
SELECT c.Sifra_Art, a.ImeArt, c.Cena, a.MalCena AS StCena, c.NabCena, a.Nabavna, COALESCE(t.ProcOsn, 0) AS POsn
FROM PerCenCeniRedov c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE c.Sifra_TipC = rtrim(@Sifra_TipC) AND date(c.Datum_Od) = date(@Datum_Od)
ORDER BY c.rowid;
