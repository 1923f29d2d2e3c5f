-- Stand-in for SQL Server: procedure sp_BrisiAkciiKolic, the package quantities of a promotion
-- (BazaAkciiPromo.DodatnoBrisi, when they may be changed).
DELETE FROM AkciiKolic WHERE Ozn_Akcija = rtrim(@Ozn_Akcija);
