-- Stand-in for SQL Server: procedure sp_BrisiCenVidVozila, removes the allowance rows of a kind of
-- transport before its rows are written again (a-cen_vidvozila); return status 0.
DELETE FROM CenVidVozila WHERE Sifra_Vid_Voz = rtrim(@Sifra_Vid_Voz);
