-- Stand-in for SQL Server: procedure sp_Izv_Konta_GStav (IzvNal.PregledNalozi "Sostojba na konta",
-- a-pregl_nalozi): per analytical account the debit, credit and balance of the ledger's lines
-- (view GKStav) whose journal date lies from @Datum_Nal_Od to @Datum_Nal_Do, and how many lines.
-- @Datum_Od, @Datum_Do, @Sifra_Nal, @Zatvoreni and @SamoNesloz go only to the journals' list
-- (sp_Pregl_Nalozi); for the accounts IzvNal.PregledNalozi sends the journal dates alone.
SELECT s.Kto_Anal AS Kto_Anal, COALESCE(MAX(n.ImeAnal), '') AS ImeAnal, s.Kto_Sint AS Kto_Sint, COUNT(*) AS BrStavki,
       SUM(s.Dolzi) AS Dolzi, SUM(s.Pobaruva) AS Pobaruva, SUM(s.Dolzi) - SUM(s.Pobaruva) AS Saldo
FROM GKStav s LEFT JOIN Anal n ON n.Kto_Anal = s.Kto_Anal
WHERE (@Datum_Nal_Od IS NULL OR s.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR s.Datum_Nal <= @Datum_Nal_Do)
GROUP BY s.Kto_Anal
ORDER BY s.Kto_Anal;
