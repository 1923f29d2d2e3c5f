-- Stand-in for SQL Server: procedure sp_PodigniKStapki: the interest rates valid from @Datum_Od (a-kstapki); no row: a new date.
SELECT Datum_Od, God_Real_St, God_Reval_St FROM KStapki WHERE Datum_Od = date(@Datum_Od);
