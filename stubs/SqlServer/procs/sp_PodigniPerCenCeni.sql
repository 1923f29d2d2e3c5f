-- Stand-in for SQL Server: procedure sp_PodigniPerCenCeni @Sifra_TipC, @Datum_Od, @Osn_OrgEd,
-- @CeniOdCenGrOrg: the articles of a periodic price list (BazaPerCenCeni.PodigniDodatno) with
-- their price, the catalogue's current retail price (StCena), purchase price, tariff rate and new
-- purchase price.
SELECT c.Sifra_Art AS Sifra_art, a.ImeArt AS Imeart, c.Cena, a.MalCena AS StCena, a.Nabavna,
       COALESCE(t.ProcOsn, 0) AS ProcOsn, c.NabCena
FROM PerCenCeni c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE c.Sifra_TipC = rtrim(@Sifra_TipC) AND date(c.Datum_Od) = date(@Datum_Od)
ORDER BY c.Sifra_Art;
