-- Stand-in for SQL Server: procedure sp_PodigniGSostav, the norm of an article in a group of units
-- (a-gsostav, BazaGSostav): one row a material with its name, unit, order and quantity for Za_Kolku.
SELECT g.Sif_GrOrg, g.Sifra_Art, g.Za_Kolku, g.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera, g.Reden, g.Kolicina
FROM GSostav g LEFT JOIN KatArt k ON k.Sifra_Art = g.Sifra_Sur
WHERE g.Sif_GrOrg = @Sif_GrOrg AND g.Sifra_Art = @Sifra_Art ORDER BY g.Reden, g.rowid;
