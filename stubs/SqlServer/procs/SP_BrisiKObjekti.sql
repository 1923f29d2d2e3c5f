-- Stand-in for SQL Server: procedure SP_BrisiKObjekti, a client's object deleted (a-kobjekt).
DELETE FROM KObj WHERE Sifra_Kup = rtrim(@Sifra_kup) AND Sifra_Obj = @Sifra_obj;
