-- Stand-in for SQL Server: procedure SP_ZacuvajPerCenCeni, one article's price in a periodic price
-- list from @Datum_Od to @Datum_Do (BazaPerCenCeni.DodatnoNov).
INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena)
VALUES (rtrim(@Sifra_TipC), date(@Datum_Od) || ' 00:00:00', date(@Datum_Do) || ' 00:00:00', rtrim(@Sifra_art), @Cena,
    CAST(@Sifra_OE AS INTEGER), COALESCE(@NabCena, 0));
