-- Stand-in for SQL Server: procedure SP_ZacuvajPerCenCeniRedov @Sifra_TipC, @Datum_Od, @Sifra_art, @Cena,
-- @NabCena (BazaPerCenCeniRedov.DodatnoNov): one article's new and purchase price in a list of fixed prices.
INSERT INTO PerCenCeniRedov (Sifra_TipC, Datum_Od, Sifra_Art, Cena, NabCena, Resen)
VALUES (rtrim(@Sifra_TipC), date(@Datum_Od) || ' 00:00:00', rtrim(@Sifra_art), @Cena, COALESCE(@NabCena, 0), 'N');
