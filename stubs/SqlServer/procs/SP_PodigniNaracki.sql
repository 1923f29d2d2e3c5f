-- Stand-in for SQL Server: procedure SP_PodigniNaracki, the header of one order by unit, type and
-- number (the columns BazaNaracki.Smesti reads, with the delivery assignment SP_Postavi_Nalog_Ispor
-- keeps), with the type's direction.
SELECT n.*
FROM Naracki n WHERE n.Sifra_oe = @Sifra_oe AND n.Sifra_nar = IFNULL(@Sifra_nar, @Sifra_dok) AND n.Broj_nar = @Broj_nar
ORDER BY n.NarID DESC LIMIT 1;
