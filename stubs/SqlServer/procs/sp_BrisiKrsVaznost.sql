-- Stand-in for SQL Server: procedure sp_BrisiKrsVaznost (BazaKrsVaznost, a-krsvaznost): the
-- exchange list of the date @Datum, deleted (before a save rewrites it, or on delete).
DELETE FROM KrsVaznost WHERE date(Datum) = date(@Datum);
