-- Stand-in for SQL Server: procedure sp_Anal_KatSpec_Zb (a-god_evid_pak): the packaging put on the
-- market as in sp_Anal_KatSpec, summed per month and kind of material (the yearly record).
SELECT CAST(strftime('%m', s.Datum_Dok) AS INT) AS Mesec, p.Sifra_TipMat, t.ImeTipMat, t.Povratna,
    ROUND(SUM(s.Kolic * p.Tezina), 4) AS VkTezina
FROM Stavr s JOIN KatSpecPakuv p ON p.Sifra_Art = s.Sifra_Art LEFT JOIN KatSpecTipMat t ON t.Sifra_TipMat = p.Sifra_TipMat
WHERE s.VlIzl = 'I' AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR instr(', ' || @KoiOE || ',', ', ' || s.Sifra_OE || ',') > 0)
  AND (@TipDok IS NULL OR instr(', ' || @TipDok || ',', ', ' || s.Sifra_Dok || ',') > 0)
  AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
GROUP BY strftime('%m', s.Datum_Dok), p.Sifra_TipMat ORDER BY 1, 2;
