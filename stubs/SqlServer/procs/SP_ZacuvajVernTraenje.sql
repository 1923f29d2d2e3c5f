-- Stand-in for SQL Server: procedure SP_ZacuvajVernTraenje @Sifra_Vernost, @Ime_Vernost
-- (BazaVernTraenje.ParamNov, a-verntraenje): a new loyalty term.
INSERT INTO VernTraenje (Sifra_Vernost, Ime_Vernost) VALUES (@Sifra_Vernost, @Ime_Vernost);
