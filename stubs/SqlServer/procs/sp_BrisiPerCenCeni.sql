-- Stand-in for SQL Server: procedure sp_BrisiPerCenCeni, the prices of a periodic price list (type
-- and start date), before they are written again or with the list (BazaPerCenCeni).
DELETE FROM PerCenCeni WHERE Sifra_TipC = rtrim(@Sifra_TipC) AND date(Datum_Od) = date(@Datum_Od);
