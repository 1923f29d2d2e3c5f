-- Stand-in for SQL Server: procedure sp_ZacuvajUsl_Komerc_Per (BazaUslKomercPer, one changed row
-- of MaskUslKomercPer): the conditions of a buyer and an article-side code valid from @Datum_Od,
-- replacing the row of the same date and payment term.
DELETE FROM Usl_Komerc_Per WHERE VlIzl = @VlIzl AND Tip_Sif_Kup = trim(@Tip_Sif_Kup) AND Sif_Kup_Gen = trim(@Sif_Kup_Gen)
    AND Tip_Sif_Art = trim(@Tip_Sif_Art) AND Sif_Art_Gen = trim(@Sif_Art_Gen) AND date(Datum_Od) = date(@Datum_Od)
    AND COALESCE(Rok_Dosp, 0) = COALESCE(@Rok_Dosp, 0);
INSERT INTO Usl_Komerc_Per (VlIzl, Tip_Sif_Kup, Sif_Kup_Gen, Tip_Sif_Art, Sif_Art_Gen, Datum_Od, Datum_Do, Rok_Dosp,
    Uces, Dod_Uces, Cena, MalCena, DanCena, DanMalCena, Korisnik, Vreme)
VALUES (@VlIzl, trim(@Tip_Sif_Kup), trim(@Sif_Kup_Gen), trim(@Tip_Sif_Art), trim(@Sif_Art_Gen), date(@Datum_Od) || ' 00:00:00',
    @Datum_Do, COALESCE(@Rok_Dosp, 0), COALESCE(@Uces, 0), COALESCE(@Dod_Uces, 0), COALESCE(@Cena, 0), COALESCE(@MalCena, 0),
    COALESCE(@DanCena, 'N'), COALESCE(@DanMalCena, 'N'), @suser_sname, datetime('now', 'localtime'));
