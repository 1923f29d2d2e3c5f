-- Stand-in for SQL Server: procedure sp_DajStapkaAkciza @Datum (UnvMater.DajAkcizaStapka; the
-- invoice print, IzvMater, for the invoice forms with excise): the excise rate in force on the
-- document's date (StapkaAkciza, the latest start not after it); no row when none.
SELECT StapkaAkciza FROM StapkaAkciza
WHERE date(Datum_Od) <= date(@Datum)
ORDER BY Datum_Od DESC
LIMIT 1;
