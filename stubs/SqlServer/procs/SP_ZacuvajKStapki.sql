-- Stand-in for SQL Server: procedure SP_ZacuvajKStapki: new interest rates from a date (a-kstapki).
INSERT INTO KStapki (Datum_Od, God_Real_St, God_Reval_St) VALUES (date(@Datum_Od), @God_Real_St, @God_Reval_St);
