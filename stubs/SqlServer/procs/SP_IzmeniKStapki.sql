-- Stand-in for SQL Server: procedure SP_IzmeniKStapki: changed interest rates of a date (a-kstapki).
UPDATE KStapki SET God_Real_St = @God_Real_St, God_Reval_St = @God_Reval_St WHERE Datum_Od = date(@Datum_Od);
