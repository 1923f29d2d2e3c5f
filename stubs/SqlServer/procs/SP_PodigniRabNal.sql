-- Stand-in for SQL Server: procedure SP_PodigniRabNal, a work order's header by cost unit and number
-- (the columns BazaRabN.Smesti reads are those of RabNal; the client first as '' when none, since
-- BazaZapPrerab.Smesti (a-zprerab) takes it as a string).
SELECT IFNULL(Sifra_Kup, '') AS Sifra_Kup, * FROM RabNal WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN;
