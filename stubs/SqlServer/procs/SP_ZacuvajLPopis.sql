-- Stand-in for SQL Server: procedure SP_ZacuvajLPopis, one counted line of a count sheet.
-- @NovNacin: 'D' only from a-od-scanpal's first line of a new sheet read from a ScanPal terminal's
-- file (the procedure then numbers the sheet); no such file is here, the sheet keeps @Broj as sent.
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis, KontrSer, Sifra_Boja, Sifra_Velic, TipUred)
VALUES (@IDPopis, @Broj, IFNULL(@Rbr, (SELECT COUNT(*) + 1 FROM LPopis WHERE IDPopis = @IDPopis AND Broj = @Broj)),
        @Sifra_art, @Popis, @KontrSer, @Sifra_Boja, @Sifra_Velic, @TipUred);
