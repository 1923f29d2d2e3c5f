-- Stand-in for SQL Server: procedure sp_ZacuvajAkciiKolic, the planned quantity of a promotion's
-- package (BazaAkciiPromo.DodatnoNov), keeping what has been delivered of it.
INSERT INTO AkciiKolic (Ozn_Akcija, Sifra_Art_Paket, Kolic_Plan, Kolic_Ispor)
SELECT rtrim(@Ozn_Akcija), rtrim(@Sifra_Art_Paket), @Kolic_Plan, 0
WHERE NOT EXISTS (SELECT 1 FROM AkciiKolic WHERE Ozn_Akcija = rtrim(@Ozn_Akcija) AND Sifra_Art_Paket = rtrim(@Sifra_Art_Paket));
UPDATE AkciiKolic SET Kolic_Plan = @Kolic_Plan WHERE Ozn_Akcija = rtrim(@Ozn_Akcija) AND Sifra_Art_Paket = rtrim(@Sifra_Art_Paket);
