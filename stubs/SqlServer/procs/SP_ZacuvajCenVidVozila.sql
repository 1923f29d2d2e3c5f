-- Stand-in for SQL Server: procedure SP_ZacuvajCenVidVozila, one allowance row (distance, price) of
-- a kind of transport (a-cen_vidvozila).
INSERT INTO CenVidVozila (Sifra_Vid_Voz, KM, Cena) VALUES (rtrim(@Sifra_Vid_Voz), @KM, @Cena);
