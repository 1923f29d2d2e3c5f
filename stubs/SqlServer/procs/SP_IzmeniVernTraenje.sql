-- Stand-in for SQL Server: procedure SP_IzmeniVernTraenje @Sifra_Vernost, @Ime_Vernost
-- (BazaVernTraenje.ParamIzm, a-verntraenje): the new name of the loyalty term of that code.
UPDATE VernTraenje SET Ime_Vernost = @Ime_Vernost WHERE Sifra_Vernost = @Sifra_Vernost;
