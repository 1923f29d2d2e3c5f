-- Stand-in for SQL Server: procedure sp_VratiIminja @Sifri, @ImeTabela, the names of the codes
-- chosen for a report's header (IzvPreglOpisi / IzvPreglFin: units, towns, regions, accounts,
-- divisions, ...): the Ime of each code of the list @Sifri (comma-separated, with or without
-- quotes) in the table's lookup view lkp_<ImeTabela>, in the order of the codes.
SELECT Ime FROM [lkp_{@ImeTabela}]
WHERE ',' || REPLACE(REPLACE(@Sifri, '''', ''), ' ', '') || ',' LIKE '%,' || TRIM(Sifra) || ',%'
ORDER BY Sifra;
