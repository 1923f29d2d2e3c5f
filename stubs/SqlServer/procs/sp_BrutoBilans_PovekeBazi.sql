-- Stand-in for SQL Server: procedure sp_BrutoBilans_PovekeBazi (IzvNal.BrutoBilans, the trial
-- balance a-brutobilans with parallel companies ticked, @ParalenliBazi the ticked databases
-- separated by commas): sp_BrutoBilans (per analytical account and unit the opening before
-- @Datum_Od, the period up to @Datum_Do, totals and balance; classes @KoiKlasi, @KtoSint,
-- @PocnuvaSo, unit or units @Koi_OE, division, @BezDivizija, @Kurs) summed over the ledger lines
-- (view GKStav) of this database, wtrg, and of the databases listed. The stand-in keeps one
-- database: a listed database adds its lines only when it names wtrg.
SELECT kto_anal, imeanal, kto_sint, imesint, klasa, sifra_oe,
       poc_dolzi, poc_pobaruva, dolzi, pobaruva, poc_dolzi + dolzi AS vk_dolzi, poc_pobaruva + pobaruva AS vk_pobaruva,
       CASE WHEN poc_dolzi + dolzi > poc_pobaruva + pobaruva THEN poc_dolzi + dolzi - poc_pobaruva - pobaruva ELSE 0 END AS saldo_dolzi,
       CASE WHEN poc_pobaruva + pobaruva > poc_dolzi + dolzi THEN poc_pobaruva + pobaruva - poc_dolzi - dolzi ELSE 0 END AS saldo_pobaruva
FROM (
    SELECT s.Kto_Anal AS kto_anal, COALESCE(MAX(n.ImeAnal), '') AS imeanal, s.Kto_Sint AS kto_sint, COALESCE(MAX(i.ImeSint), '') AS imesint,
           substr(s.Kto_Anal, 1, 1) AS klasa, s.Sifra_OE AS sifra_oe,
           ROUND(SUM(CASE WHEN @Datum_Od IS NOT NULL AND s.Datum_Nal < @Datum_Od THEN s.Dolzi ELSE 0 END) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS poc_dolzi,
           ROUND(SUM(CASE WHEN @Datum_Od IS NOT NULL AND s.Datum_Nal < @Datum_Od THEN s.Pobaruva ELSE 0 END) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS poc_pobaruva,
           ROUND(SUM(CASE WHEN @Datum_Od IS NULL OR s.Datum_Nal >= @Datum_Od THEN s.Dolzi ELSE 0 END) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS dolzi,
           ROUND(SUM(CASE WHEN @Datum_Od IS NULL OR s.Datum_Nal >= @Datum_Od THEN s.Pobaruva ELSE 0 END) / CASE WHEN @Kurs > 0 THEN @Kurs ELSE 1 END, 2) AS pobaruva
    FROM (SELECT g.*, 'wtrg' AS ImeBaza FROM GKStav g
      UNION ALL SELECT g.*, 'wtrg' FROM GKStav g
      WHERE ',' || replace(replace(lower(@ParalenliBazi), '''', ''), ' ', '') || ',' LIKE '%,wtrg,%') s LEFT JOIN Anal n ON n.Kto_Anal = s.Kto_Anal LEFT JOIN Sint i ON i.Kto_Sint = s.Kto_Sint
    WHERE (@Datum_Do IS NULL OR s.Datum_Nal <= @Datum_Do)
      AND (@KoiKlasi IS NULL OR ',' || replace(replace(@KoiKlasi, '''', ''), ' ', '') || ',' LIKE '%,' || substr(s.Kto_Anal, 1, 1) || ',%')
      AND (@KtoSint IS NULL OR s.Kto_Sint = @KtoSint)
      AND (@PocnuvaSo IS NULL OR s.Kto_Anal LIKE @PocnuvaSo || '%')
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@Koi_OE IS NULL OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))
      AND (@Sifra_Div IS NULL OR s.Sifra_Div = CAST(@Sifra_Div AS TEXT))
      AND (COALESCE(@BezDivizija, 'N') <> 'D' OR COALESCE(s.Sifra_Div, '') = '')
    GROUP BY s.Kto_Anal, s.Sifra_OE)
ORDER BY kto_anal, sifra_oe;
