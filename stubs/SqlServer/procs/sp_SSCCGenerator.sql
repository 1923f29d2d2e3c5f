-- Stand-in for SQL Server: procedure sp_SSCCGenerator @SSCCPrefix, @SSCCFinal OUTPUT
-- (ObrSSCCGenerirajPecati.Generiraj_I_Pecati_SSCC; MaskDokRabNal with Konfig DaliSSCCPovekeArtPriem D,
-- a receiving document's pallet mark): the next pallet mark (SSCC) of the prefix: the prefix, the
-- serial after the highest one already kept in SSCC under it, padded to 17 digits, and the GS1
-- check digit.
WITH n AS (SELECT IFNULL(@SSCCPrefix, '') AS Pre,
                  IFNULL((SELECT MAX(CAST(substr(s.SSCC_Oznaka, length(IFNULL(@SSCCPrefix, '')) + 1, 17 - length(IFNULL(@SSCCPrefix, ''))) AS INTEGER))
                          FROM SSCC s WHERE length(s.SSCC_Oznaka) = 18 AND substr(s.SSCC_Oznaka, 1, length(IFNULL(@SSCCPrefix, ''))) = IFNULL(@SSCCPrefix, '')), 0) + 1 AS Br),
b AS (SELECT Pre || substr('00000000000000000' || Br, -(17 - length(Pre))) AS Telo FROM n),
c(i, Zbir) AS (SELECT 0, 0 UNION ALL
               SELECT i + 1, Zbir + CAST(substr((SELECT Telo FROM b), i + 1, 1) AS INTEGER) * CASE WHEN (16 - i) % 2 = 0 THEN 3 ELSE 1 END FROM c WHERE i < 17)
SELECT Telo || ((10 - (SELECT Zbir FROM c WHERE i = 17) % 10) % 10) AS SSCCFinal FROM b;
