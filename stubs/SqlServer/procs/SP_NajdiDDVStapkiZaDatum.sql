-- Stand-in for SQL Server: procedure SP_NajdiDDVStapkiZaDatum @Datum (BazaDDVStapki): the VAT
-- rates that hold on that date.
SELECT Stapka1, Stapka2 FROM DDVStapki WHERE Od_Datum <= @Datum ORDER BY Od_Datum DESC LIMIT 1;
