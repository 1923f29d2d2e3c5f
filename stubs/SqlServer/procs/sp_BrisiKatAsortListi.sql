-- Stand-in for SQL Server: procedure sp_BrisiKatAsortListi @Broj_ALista (BazaKatAsortListi, a-katlisti): the list's rows.
DELETE FROM KatAsortListi WHERE Broj_ALista = @Broj_ALista;
