-- Stand-in for SQL Server: procedure sp_PodigniSostPelveLinStavki @Sifra_Art, @Sifra_Boja (a-sostav-t,
-- BazaPelveLinSostav.PodigniDodatno): the materials of article @Sifra_Art's bill of material in colour
-- @Sifra_Boja (SostavPelveLin): each material with its name and unit (KatArt), its colour and the
-- colour's name (Boja), quantity and colour mark, in the order they were stored.
SELECT s.Sifra_Sur, IFNULL(a.ImeArt, '') AS ImeSur, s.Sifra_Boja_Sur, IFNULL(b.ImeBoja, '') AS ImeBojaSur, s.Kolic,
    IFNULL(a.EdMera, '') AS EdMera, IFNULL(s.Oznaka_Boja, '') AS Oznaka_Boja
FROM SostavPelveLin s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Sur LEFT JOIN Boja b ON b.Sifra_Boja = s.Sifra_Boja_Sur
WHERE s.Sifra_Art = @Sifra_Art AND s.Sifra_Boja = @Sifra_Boja
ORDER BY s.rowid;
