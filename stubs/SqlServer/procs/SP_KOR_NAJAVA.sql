-- Stand-in for SQL Server: procedure SP_KOR_NAJAVA @operacija, @opis, @dozv_def. Records a menu
-- operation and its default right (a-prevz_oper), keeping one row per operation.
INSERT OR REPLACE INTO Operacii (Operacija, Opis, Dozv_Def) VALUES (@operacija, @opis, @dozv_def);
