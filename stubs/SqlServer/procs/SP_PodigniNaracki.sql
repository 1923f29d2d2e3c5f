-- Stand-in for SQL Server: procedure SP_PodigniNaracki, the header of one order by unit, type and
-- number (the columns BazaNaracki.Smesti reads), with the type's direction.
SELECT n.*, '' AS Sifra_Za_Org, '' AS Sifra_Za_Dok, '' AS Sifra_Za_Prim
FROM Naracki n WHERE n.Sifra_oe = @Sifra_oe AND n.Sifra_nar = IFNULL(@Sifra_nar, @Sifra_dok) AND n.Broj_nar = @Broj_nar
ORDER BY n.NarID DESC LIMIT 1;
