-- Stand-in for SQL Server: procedure sp_ZacuvajKObjSliki, the picture of a client's object saved (a-kobjekt).
INSERT INTO KObjSliki (Sifra_Kup, Sifra_Obj, SlikaKObj, ImeFile) VALUES (rtrim(@Sifra_Kup), @Sifra_Obj, @SlikaKObj, @ImeFile);
