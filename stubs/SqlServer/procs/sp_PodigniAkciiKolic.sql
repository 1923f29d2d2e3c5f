-- Stand-in for SQL Server: procedure sp_PodigniAkciiKolic, the planned and delivered quantity of a
-- promotion's package (BazaAkciiPromo.PodigniAkcKol).
SELECT Sifra_Art_Paket, Kolic_Plan, Kolic_Ispor FROM AkciiKolic WHERE Ozn_Akcija = rtrim(@Ozn_Akcija);
