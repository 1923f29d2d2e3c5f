-- Stand-in for SQL Server: procedure sp_PodigniCenVidVozila @Sifra_Vid_Voz, the allowance rows of
-- one kind of transport (a-cen_vidvozila, BazaCenVidVoz.PodigniDodatno reads KM and Cena).
SELECT KM, Cena FROM CenVidVozila WHERE Sifra_Vid_Voz = rtrim(@Sifra_Vid_Voz) ORDER BY KM;
