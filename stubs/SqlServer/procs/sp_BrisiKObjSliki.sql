-- Stand-in for SQL Server: procedure sp_BrisiKObjSliki, the picture of a client's object deleted (a-kobjekt).
DELETE FROM KObjSliki WHERE Sifra_Kup = rtrim(@Sifra_Kup) AND Sifra_Obj = @Sifra_Obj;
