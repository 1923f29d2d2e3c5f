-- Stand-in for SQL Server: procedure sp_PregledSostavPelveLin (IzvMatic.PreglSostavPelveLin, a-sostav-t's
-- Pregled): every bill of material by colour (SostavPelveLin): the product and its colour, each raw
-- material with its colour, quantity and colour mark, with the names of articles and colours.
SELECT s.Sifra_Art, a.ImeArt, s.Sifra_Boja, b.ImeBoja, s.Sifra_Sur, r.ImeArt AS ImeSur, r.EdMera,
    s.Sifra_Boja_Sur, bs.ImeBoja AS ImeBojaSur, s.Kolic, s.Oznaka_Boja
FROM SostavPelveLin s
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN KatArt r ON r.Sifra_Art = s.Sifra_Sur
LEFT JOIN Boja b ON b.Sifra_Boja = s.Sifra_Boja LEFT JOIN Boja bs ON bs.Sifra_Boja = s.Sifra_Boja_Sur
ORDER BY s.Sifra_Art, s.Sifra_Boja, s.Sifra_Sur;
