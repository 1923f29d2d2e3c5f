-- Stand-in for SQL Server: procedure sp_PodigniBrNar, the last number of the orders of a unit and
-- type (BazaBrNar; the key comes as @Sifra_nar or @Sifra_dok). No row when there is none yet.
SELECT Sifra_oe AS Sifra_OE, Sifra_nar AS Sifra_Nar, MAX(Broj_nar) AS Broj_nar
FROM Naracki WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = IFNULL(@Sifra_nar, @Sifra_dok)
GROUP BY Sifra_oe, Sifra_nar;
