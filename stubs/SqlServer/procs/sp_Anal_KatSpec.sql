-- Stand-in for SQL Server: procedure sp_Anal_KatSpec (a-mes_evid_pak, IzvMater.AnalKatSpecPakuv):
-- the packaging that went out with the outgoing items (VlIzl 'I') of unit @Sifra_OE or of the units
-- listed in @KoiOE ("1, 2"), of the document types listed in @TipDok, in the period and article
-- range (a NULL bound is open): one row an item and packaging component (KatSpecPakuv) with the
-- quantity, the component's weight and the weight put on the market.
SELECT s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, date(s.Datum_Dok) AS Datum_Dok, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic,
    p.Vid_Pakuv, p.Sifra_TipMat, t.ImeTipMat, p.Opis_Komp, p.Tezina, ROUND(s.Kolic * p.Tezina, 4) AS VkTezina
FROM Stavr s JOIN KatSpecPakuv p ON p.Sifra_Art = s.Sifra_Art LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
    LEFT JOIN KatSpecTipMat t ON t.Sifra_TipMat = p.Sifra_TipMat
WHERE s.VlIzl = 'I' AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR instr(', ' || @KoiOE || ',', ', ' || s.Sifra_OE || ',') > 0)
  AND (@TipDok IS NULL OR instr(', ' || @TipDok || ',', ', ' || s.Sifra_Dok || ',') > 0)
  AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
ORDER BY s.Sifra_OE, s.Datum_Dok, s.Broj_Dok, s.RBr, p.rowid;
