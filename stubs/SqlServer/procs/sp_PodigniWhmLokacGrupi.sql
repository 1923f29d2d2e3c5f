-- Stand-in for SQL Server: procedure sp_PodigniWhmLokacGrupi @Sifra_Oe, @Sifra_Gr (a-whmlokacgrupi,
-- BazaWhmLokacGrupi): the locations of the unit that hold the article group, with their names and
-- priorities; no row for a group that has none yet.
SELECT g.Sifra_Oe, g.Sifra_Gr, g.Lokac_ID AS Lokac_Id, COALESCE(l.Lokac_Ime, '') AS Lokac_Ime, g.Prioritet
FROM WhmLokacGrupi g LEFT JOIN WhmLokacija l ON l.Sifra_Oe = g.Sifra_Oe AND l.Lokac_ID = g.Lokac_ID
WHERE g.Sifra_Oe = @Sifra_Oe AND g.Sifra_Gr = @Sifra_Gr
ORDER BY g.Prioritet, g.Lokac_ID;
