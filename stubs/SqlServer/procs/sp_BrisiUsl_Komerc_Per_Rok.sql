-- Stand-in for SQL Server: procedure sp_BrisiUsl_Komerc_Per_Rok (BazaUslKomercPer, conditions by
-- payment term): every term row of a buyer and an article-side code valid from @Datum_Od, before
-- the marked rows are written again.
-- @Datum_Do: BazaUslKomercPer always sends NULL.
DELETE FROM Usl_Komerc_Per WHERE VlIzl = @VlIzl AND Tip_Sif_Kup = trim(@Tip_Sif_Kup) AND Sif_Kup_Gen = trim(@Sif_Kup_Gen)
    AND Tip_Sif_Art = trim(@Tip_Sif_Art) AND Sif_Art_Gen = trim(@Sif_Art_Gen) AND date(Datum_Od) = date(@Datum_Od);
