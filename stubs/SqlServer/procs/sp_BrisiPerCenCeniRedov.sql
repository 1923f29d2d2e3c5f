-- Stand-in for SQL Server: procedure sp_BrisiPerCenCeniRedov @Sifra_TipC, @Datum_Od
-- (BazaPerCenCeniRedov): every line of a list of fixed prices, before it is written again or deleted.
DELETE FROM PerCenCeniRedov WHERE Sifra_TipC = rtrim(@Sifra_TipC) AND date(Datum_Od) = date(@Datum_Od);
