-- Stand-in for SQL Server: procedure SP_ZacuvajDokrStorno @Dokr_ID_Orig, @Dokr_ID_Storno (RETURN 0)
-- (UnvStorno.DodajDokrStorno, a-storno): the reversing document's link to the one it reverses.
INSERT INTO DokrStorno (Dokr_ID_Orig, Dokr_ID_Storno) VALUES (@Dokr_ID_Orig, @Dokr_ID_Storno);
