-- Stand-in for SQL Server: procedure SP_IzmeniProdMest, a changed point of sale.
UPDATE ProdMest SET Opis = @Opis, Opis2 = @Opis2, Sifra_Kup = @Sifra_Kup, Sifra_Obj = @Sifra_Obj, Posrednik = @Posrednik,
    BrMotor = @BrMotor, BarKod = @BarKod, Litri = @Litri, Sif_TipProdM = @Sif_TipProdM, Proizv = @Proizv, Godina = @Godina,
    Dimenzii = @Dimenzii, Led = @Led, Zabel = @Zabel, Sifra_Golemina = @Sifra_Golemina, Sifra_Pat = @Sifra_Pat
WHERE Sifra_Mest = @Sifra_Mest;
