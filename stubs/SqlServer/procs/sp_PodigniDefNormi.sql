-- Stand-in for SQL Server: procedure sp_PodigniDefNormi, the norms of one machine and operation
-- (BazaDefNormi: Smesti reads the machine as Sifra_Oe and the operation as BrojInvP, PodigniDodatno
-- each article with its name and Brivalin). No rows: new norms.
SELECT n.Sifra_Mas AS Sifra_Oe, n.Sifra_Op AS BrojInvP, n.Sifra_Art, k.ImeArt, n.Brivalin
FROM DefNormi n LEFT JOIN KatArt k ON k.Sifra_Art = n.Sifra_Art
WHERE (@Sifra_Mas IS NULL OR n.Sifra_Mas = @Sifra_Mas) AND (@Sifra_Op IS NULL OR n.Sifra_Op = @Sifra_Op) ORDER BY n.rowid;
