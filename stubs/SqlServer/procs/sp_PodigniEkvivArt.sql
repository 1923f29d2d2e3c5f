-- Stand-in for SQL Server: procedure sp_PodigniEkvivArt (BazaEkvivArt, a-ekvivart): the articles of the
-- group of equivalents @IdEkviv with their names and quantities; no row: no such group.
SELECT e.IdEkviv, e.Rbr, e.Sifra_Art, a.imeart AS ImeArt, e.Za_Kolku
FROM EkvivArt e LEFT JOIN KatArt a ON a.Sifra_Art = e.Sifra_Art
WHERE e.IdEkviv = @IdEkviv ORDER BY e.Rbr;
