-- Stand-in for SQL Server: procedure SP_Proveri_DokrStorno @DokrID, @DaliEStorniran OUTPUT,
-- @DaliEStorno OUTPUT (RETURN 0) (UnvStorno.ProveriDokrStorno: MaskDokr refuses to change either
-- document of a reversal): 'D' when the document was reversed, 'D' when it reverses another.
SELECT CASE WHEN EXISTS (SELECT 1 FROM DokrStorno WHERE Dokr_ID_Orig = @DokrID) THEN 'D' ELSE 'N' END AS DaliEStorniran,
       CASE WHEN EXISTS (SELECT 1 FROM DokrStorno WHERE Dokr_ID_Storno = @DokrID) THEN 'D' ELSE 'N' END AS DaliEStorno;
