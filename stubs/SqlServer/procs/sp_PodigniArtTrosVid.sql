-- Stand-in for SQL Server: procedure sp_PodigniArtTrosVid, the kinds of cost of a production line
-- with their norm per so many of the product and the variable part (a-def-tros-vid, BazaArtTrosVid:
-- the key row, then its items from the same result).
SELECT a.Sifra_Linija, a.Sifra_TrosV, v.ImeTrosV, a.Normativ, a.Za_EdMera, a.Za_Kolku, a.VarDel
FROM ArtTrosVid a LEFT JOIN TrosokVid v ON v.Sifra_TrosV = a.Sifra_TrosV
WHERE (@Sifra_Linija IS NULL OR a.Sifra_Linija = @Sifra_Linija) ORDER BY a.rowid;
