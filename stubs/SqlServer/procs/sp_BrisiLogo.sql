-- Stand-in for SQL Server: procedure sp_BrisiLogo @TipObr, @Sifra_OE, @Sifra_Dok, deletes the
-- letterhead and print layout of a form type, unit and document type.
DELETE FROM Logo WHERE TipObr = @TipObr AND IFNULL(Sifra_OE, 0) = IFNULL(@Sifra_OE, 0) AND IFNULL(Sifra_Dok, 0) = IFNULL(@Sifra_Dok, 0);
