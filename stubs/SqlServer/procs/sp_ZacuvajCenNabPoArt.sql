-- Stand-in for SQL Server: procedure sp_ZacuvajCenNabPoArt, one article's cost price of a month.
INSERT INTO CenNabPoArt (Sifra_Art, Godina, Mesec, Cena_Surovini, Cena_Energ, Cena_Amort, Cena_Plata, Cena_Dr)
VALUES (@Sifra_Art, @Godina, @Mesec, @Cena_Surovini, @Cena_Energ, @Cena_Amort, @Cena_Plata, @Cena_Dr);
