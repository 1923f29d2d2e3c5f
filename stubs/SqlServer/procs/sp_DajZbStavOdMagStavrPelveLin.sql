-- Stand-in for SQL Server: procedure sp_DajZbStavOdMagStavrPelveLin (Konfig daliboivel D: a-lpopis
-- "Prevzemi", MaskLPopis.NapolniArtikliOdDokrID; MaskDevKalk's takeover): the warehouse items (MagStavr)
-- of the material document @DokrID summed per article, colour and size, the colour and size read from
-- the item's lot "article colour:size" (blank when the lot has none), in the order of their first item.
SELECT Sifra_Art, Sifra_Boja, Sifra_Velic, SUM(ABS(Kolic)) AS Kolic, MIN(Rbr) AS PrvRbr, MIN(MagStavrID) AS PrvID
FROM (SELECT Sifra_Art, Kolic, Rbr, MagStavrID,
             CASE WHEN instr(l, ' ') > 1 AND instr(l, ':') > instr(l, ' ')
                  THEN substr(l, instr(l, ' ') + 1, instr(l, ':') - instr(l, ' ') - 1) ELSE '' END AS Sifra_Boja,
             CASE WHEN instr(l, ' ') > 1 AND instr(l, ':') > instr(l, ' ')
                  THEN substr(l, instr(l, ':') + 1) ELSE '' END AS Sifra_Velic
      FROM (SELECT Sifra_Art, Kolic, Rbr, MagStavrID, trim(IFNULL(LotBr, '')) AS l FROM MagStavr WHERE DokrID = @DokrID))
GROUP BY Sifra_Art, Sifra_Boja, Sifra_Velic ORDER BY PrvRbr, PrvID;
