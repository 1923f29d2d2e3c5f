-- Stand-in for SQL Server: procedure SP_ZacuvajProdMest, a new point of sale (BazaProdMest).
INSERT INTO ProdMest (Sifra_Mest, Opis, Opis2, Sifra_Kup, Sifra_Obj, Posrednik, BrMotor, BarKod, Litri, Sif_TipProdM,
    Proizv, Godina, Dimenzii, Led, Zabel, Sifra_Golemina, Sifra_Pat)
VALUES (@Sifra_Mest, @Opis, @Opis2, @Sifra_Kup, @Sifra_Obj, @Posrednik, @BrMotor, @BarKod, @Litri, @Sif_TipProdM,
    @Proizv, @Godina, @Dimenzii, @Led, @Zabel, @Sifra_Golemina, @Sifra_Pat);
