-- Stand-in for SQL Server: procedure SP_NajdiDDVStapkiZaDatum @Datum: the VAT rates (general
-- Stapka1, reduced Stapka2) valid on that date, the latest row of DDVStapki from before it.
SELECT Stapka1, Stapka2 FROM DDVStapki WHERE Od_Datum <= @Datum ORDER BY Od_Datum DESC LIMIT 1;
