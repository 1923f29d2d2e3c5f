-- Stand-in for SQL Server: procedure SP_IzmeniKnigaTrg (BazaKnigaTrg, a-trg_knigavn): a changed entry of the trade book.
UPDATE KnigaTrg SET Sifra_OE = @Sifra_OE, Datum_Dok = @Datum_Dok, Datum_knz = @Datum_knz, Broj = @Broj, Opis = @Opis,
       ProdVredn = @ProdVredn, VkalkDan = @VkalkDan, ObvrskaDan = @ObvrskaDan, VrednProd = @VrednProd, NabVred = @NabVred, Uplata_DR = @Uplata_DR
WHERE InterenBr = @InterenBr;
