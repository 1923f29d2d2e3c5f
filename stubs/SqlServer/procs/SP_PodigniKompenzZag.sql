-- Stand-in for SQL Server: procedure SP_PodigniKompenzZag, the header of one compensation (BazaKomp.Smesti).
SELECT * FROM Kompenz WHERE Broj_Komp = @Broj_komp;
