-- Stand-in for SQL Server: procedure SP_ZacuvajOperacGr, a new group of operations (a-operac-gr, BazaOperacGr).
INSERT INTO OperacGr (Sif_OperGr, ImeOperGr) VALUES (rtrim(@Sif_OperGr), @ImeOperGr);
