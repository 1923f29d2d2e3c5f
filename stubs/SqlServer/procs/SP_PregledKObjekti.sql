-- Stand-in for SQL Server: procedure SP_PregledKObjekti @Sifra_Kup (the client's objects list of a client
-- with ImaObj D: a-devfri, a-matdok, the order screens and reports, UnvKomObj): the client's active
-- objects (KObj), by number; RETURN_VALUE 0.
SELECT Sifra_Obj, ImeObj FROM KObj WHERE Sifra_Kup = rtrim(@Sifra_Kup) AND COALESCE(Aktiven, 'D') <> 'N' ORDER BY Sifra_Obj;
