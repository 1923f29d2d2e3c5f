-- Stand-in for SQL Server: procedure sp_NajdiKonfNasObjMatic (with Konfig ImeOvojObj set: the article and
-- client screens ask which site keeps a code; SrvKonfObj.MozeVoOvojObjVidiMatic): the row of
-- KonfNasObjMatic for table @Tabela whose code range holds the code (@SifraS between Poc_Char and Kr_Char,
-- or @SifraI between Poc_Int and Kr_Int; a row without a range takes every code), one with a range
-- first; its site Izvor and transfer settings as the outputs, none when no row fits.
SELECT Izvor, OdmaPrenos, PrenosVoObj, Vleci, Turni
FROM KonfNasObjMatic
WHERE Tabela = @Tabela
  AND CASE WHEN @SifraS IS NOT NULL THEN (Poc_Char IS NULL OR @SifraS >= Poc_Char) AND (Kr_Char IS NULL OR @SifraS <= Kr_Char)
           ELSE (Poc_Int IS NULL OR @SifraI >= Poc_Int) AND (Kr_Int IS NULL OR @SifraI <= Kr_Int) END
ORDER BY (Poc_Char IS NOT NULL OR Poc_Int IS NOT NULL) DESC
LIMIT 1;
