-- Stand-in for SQL Server: procedure sp_Pregled_Popis_Inventar @Sifra_OE, @Broj_InvP
-- (a-popL_inventar, report crPopisInv): the lines of an inventory list of the points of sale,
-- each with the client it was found with and the client the point of sale is placed with.
SELECT i.Sifra_Oe AS Sifra_OE, i.BrojInvP, i.Datum_InvP, i.Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup, i.Sifra_Obj,
       i.Sifra_Mest, IFNULL(m.Opis, '') AS Opis, i.Popis, IFNULL(m.Sifra_Kup, '') AS Postaven_Kaj
FROM InvPopis i LEFT JOIN Komint k ON k.Sifra_Kup = i.Sifra_Kup LEFT JOIN ProdMest m ON m.Sifra_Mest = i.Sifra_Mest
WHERE i.Sifra_Oe = @Sifra_OE AND i.BrojInvP = @Broj_InvP
ORDER BY i.Sifra_Kup, i.Sifra_Mest;
