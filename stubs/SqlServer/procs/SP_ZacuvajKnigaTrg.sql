-- Stand-in for SQL Server: procedure SP_ZacuvajKnigaTrg (BazaKnigaTrg, a-trg_knigavn): a new entry of the trade book.
-- @Datum and @DokrID are not sent here: ObrVnesTrgKniga sends them to sp_DajDokumenti, which finds the documents.
INSERT INTO KnigaTrg (InterenBr, Sifra_OE, Datum_Dok, Datum_knz, Broj, Opis, ProdVredn, VkalkDan, ObvrskaDan, VrednProd, NabVred, Uplata_DR)
VALUES (@InterenBr, @Sifra_OE, @Datum_Dok, @Datum_knz, @Broj, @Opis, @ProdVredn, @VkalkDan, @ObvrskaDan, @VrednProd, @NabVred, @Uplata_DR);
