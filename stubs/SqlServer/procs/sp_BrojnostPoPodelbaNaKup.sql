-- Stand-in for SQL Server: procedure sp_BrojnostPoPodelbaNaKup (IzvKomerc.VkrstProd, a-vkrs_pokom with
-- "Skraten" or "Prosiren" on the tab of the active clients): how many active clients (Komint, Aktiven
-- D or none) there are per row grouping @PoRedovi and column grouping @PoKoloni of the client's own
-- codes (KO client, GR city, RE region, TK client type letter, NI level, ST client type, VP kind of
-- point of sale, PT the client's salesman, D1..D7 its divisions; the groupings of documents, OE, ME,
-- TD, PI and OB, give one empty group); @BrKoloni the number of columns. Filtered by the client range,
-- type letters (@TipKup), cities (@Koi_Gradovi), regions (@Koi_Regioni), type (@Sifra_Tip), kind of
-- point of sale (@Sifra_VPJ), the client's salesmen (@KoiPat) and divisions @Pod1..@Pod7 (@KFPod1..7
-- D: all but that division, a client of none included). In the order @Podred (A name, else code).
DROP TABLE IF EXISTS temp.BrojKomint;
CREATE TEMP TABLE BrojKomint AS
SELECT CASE @PoRedovi WHEN 'KO' THEN m.Sifra_Kup WHEN 'GR' THEN m.SMesto WHEN 'RE' THEN m.Sifra_reg WHEN 'TK' THEN m.TipKup
            WHEN 'NI' THEN m.Sifra_Nivo WHEN 'ST' THEN m.Sifra_Tip WHEN 'VP' THEN m.Sifra_VPJ WHEN 'PT' THEN m.Sifra_Pat
            WHEN 'D1' THEN m.Kdrugo1 WHEN 'D2' THEN m.Kdrugo2 WHEN 'D3' THEN m.Kdrugo3 WHEN 'D4' THEN m.Kdrugo4
            WHEN 'D5' THEN m.Kdrugo5 WHEN 'D6' THEN m.Kdrugo6 WHEN 'D7' THEN m.Kdrugo7 END AS Tip,
       CASE @PoKoloni WHEN 'KO' THEN m.Sifra_Kup WHEN 'GR' THEN m.SMesto WHEN 'RE' THEN m.Sifra_reg WHEN 'TK' THEN m.TipKup
            WHEN 'NI' THEN m.Sifra_Nivo WHEN 'ST' THEN m.Sifra_Tip WHEN 'VP' THEN m.Sifra_VPJ WHEN 'PT' THEN m.Sifra_Pat
            WHEN 'D1' THEN m.Kdrugo1 WHEN 'D2' THEN m.Kdrugo2 WHEN 'D3' THEN m.Kdrugo3 WHEN 'D4' THEN m.Kdrugo4
            WHEN 'D5' THEN m.Kdrugo5 WHEN 'D6' THEN m.Kdrugo6 WHEN 'D7' THEN m.Kdrugo7 END AS SifraPodel,
       m.Sifra_Kup, m.ImeKup
FROM Komint m
WHERE IFNULL(m.Aktiven, 'D') = 'D'
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@TipKup IS NULL OR instr(',' || replace(replace(@TipKup, '''', ''), ' ', '') || ',', ',' || m.TipKup || ',') > 0)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
  AND (@KoiPat IS NULL OR instr(',' || replace(replace(@KoiPat, '''', ''), ' ', '') || ',', ',' || CAST(m.Sifra_Pat AS INT) || ',') > 0)
  AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@Sifra_VPJ IS NULL OR CAST(m.Sifra_VPJ AS INT) = CAST(@Sifra_VPJ AS INT))
  AND (@Pod1 IS NULL OR COALESCE(CAST(m.Kdrugo1 AS INT) = CAST(@Pod1 AS INT), 0) = (COALESCE(@KFPod1, '') <> 'D'))
  AND (@Pod2 IS NULL OR COALESCE(CAST(m.Kdrugo2 AS INT) = CAST(@Pod2 AS INT), 0) = (COALESCE(@KFPod2, '') <> 'D'))
  AND (@Pod3 IS NULL OR COALESCE(CAST(m.Kdrugo3 AS INT) = CAST(@Pod3 AS INT), 0) = (COALESCE(@KFPod3, '') <> 'D'))
  AND (@Pod4 IS NULL OR COALESCE(CAST(m.Kdrugo4 AS INT) = CAST(@Pod4 AS INT), 0) = (COALESCE(@KFPod4, '') <> 'D'))
  AND (@Pod5 IS NULL OR COALESCE(CAST(m.Kdrugo5 AS INT) = CAST(@Pod5 AS INT), 0) = (COALESCE(@KFPod5, '') <> 'D'))
  AND (@Pod6 IS NULL OR COALESCE(CAST(m.Kdrugo6 AS INT) = CAST(@Pod6 AS INT), 0) = (COALESCE(@KFPod6, '') <> 'D'))
  AND (@Pod7 IS NULL OR COALESCE(CAST(m.Kdrugo7 AS INT) = CAST(@Pod7 AS INT), 0) = (COALESCE(@KFPod7, '') <> 'D'));
SELECT COUNT(DISTINCT COALESCE(SifraPodel, '')) AS BrKoloni FROM BrojKomint;
SELECT COALESCE(Tip, '') AS Tip, CASE @PoRedovi WHEN 'KO' THEN MIN(ImeKup) ELSE COALESCE(Tip, '') END AS Ime,
       COALESCE(SifraPodel, '') AS SifraPodel, CASE @PoKoloni WHEN 'KO' THEN MIN(ImeKup) ELSE COALESCE(SifraPodel, '') END AS ImePodel,
       COUNT(*) AS Brojnost
FROM BrojKomint
GROUP BY COALESCE(Tip, ''), COALESCE(SifraPodel, '')
ORDER BY CASE WHEN @Podred = 'A' THEN Ime ELSE COALESCE(Tip, '') END, COALESCE(SifraPodel, '');
