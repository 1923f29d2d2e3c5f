-- Stand-in for SQL Server: procedure SP_PodigniStaProdMest, a movement of a point of sale by its
-- number (BazaStaProd.Smesti; its description as OpisOdStaPrMest).
SELECT Broj_Dok, Sifra_Mest, Datum_Dok, Opis AS OpisOdStaPrMest, Sifra_Kup, Sifra_Obj, Sifra_Ser, VlIzlPros, Iznos,
       identif_br, Sifra_Pat, Sifra_Pat_Zaliha
FROM StaProdMest WHERE Broj_Dok = @Broj_Dok;
