-- Stand-in for SQL Server: procedure SP_PodigniRabNal, a work order's header by cost unit and number
-- (the columns BazaRabN.Smesti reads are those of RabNal).
SELECT * FROM RabNal WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN;
