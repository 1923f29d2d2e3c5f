-- Stand-in for SQL Server: procedure sp_PodigniKObjSliki, the picture of a client's object (a-kobjekt).
SELECT SlikaKObj FROM KObjSliki WHERE Sifra_Kup = rtrim(@Sifra_Kup) AND Sifra_Obj = @Sifra_Obj;
