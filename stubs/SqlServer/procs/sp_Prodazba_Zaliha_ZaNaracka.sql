-- Stand-in for SQL Server: procedure sp_Prodazba_Zaliha_ZaNaracka, an order from sales and stock
-- (a-podg_narac_prodzal, PodgEvidF "NAR"; IzvMater.NaracPoBoi): per article (@SoBoiGolemini 'D': and
-- colour and size, which the item's lot carries as "article colour:size") what unit @Sifra_OE_Prod
-- sold (outgoing items of invoices and receipts, TipDok DaliFin or DaliFisc 'D') from @Datum_Prod_Od
-- to @Datum_Prod_Do, articles @Sifra_Art_Od to @Sifra_Art_Do, group @Sifra_Gr and subgroup
-- @Sifra_Podg (NULL: any), the stock of unit @Sifra_OE_Zal (every item in less every item out) and
-- what to order: the sales less the stock, not below 0. @KoiArt 'Z' keeps only the rows with stock.
WITH s AS (
    SELECT s.Sifra_Art, s.Kolic, s.VlIzl, s.Sifra_OE, s.DokrID,
        CASE WHEN @SoBoiGolemini = 'D' AND instr(s.LotBr, ' ') > 1 AND instr(s.LotBr, ':') > instr(s.LotBr, ' ')
            THEN substr(s.LotBr, instr(s.LotBr, ' ') + 1, instr(s.LotBr, ':') - instr(s.LotBr, ' ') - 1) ELSE '' END AS Boja,
        CASE WHEN @SoBoiGolemini = 'D' AND instr(s.LotBr, ' ') > 1 AND instr(s.LotBr, ':') > instr(s.LotBr, ' ')
            THEN substr(s.LotBr, instr(s.LotBr, ':') + 1) ELSE '' END AS Golemina
    FROM Stavr s),
p AS (
    SELECT s.Sifra_Art, s.Boja, s.Golemina, SUM(s.Kolic) AS Prodazba
    FROM s JOIN Dokr d ON d.DokrID = s.DokrID JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
        LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE s.VlIzl = 'I' AND (t.DaliFin = 'D' OR t.DaliFisc = 'D')
      AND (@Sifra_OE_Prod IS NULL OR d.Sifra_oe = @Sifra_OE_Prod)
      AND (@Datum_Prod_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Prod_Od)) AND (@Datum_Prod_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Prod_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
    GROUP BY s.Sifra_Art, s.Boja, s.Golemina),
z AS (
    SELECT Sifra_Art, Boja, Golemina, SUM(CASE VlIzl WHEN 'V' THEN Kolic ELSE -Kolic END) AS Zaliha
    FROM s WHERE @Sifra_OE_Zal IS NULL OR Sifra_OE = @Sifra_OE_Zal GROUP BY Sifra_Art, Boja, Golemina)
SELECT p.Sifra_Art, a.ImeArt, a.EdMera, p.Boja, p.Golemina, p.Prodazba, IFNULL(z.Zaliha, 0) AS Zaliha,
    MAX(p.Prodazba - IFNULL(z.Zaliha, 0), 0) AS Naracka
FROM p LEFT JOIN z ON z.Sifra_Art = p.Sifra_Art AND z.Boja = p.Boja AND z.Golemina = p.Golemina
    LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
WHERE @KoiArt <> 'Z' OR IFNULL(z.Zaliha, 0) > 0
ORDER BY p.Sifra_Art, p.Boja, p.Golemina;
