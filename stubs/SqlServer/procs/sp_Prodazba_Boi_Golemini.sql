-- Stand-in for SQL Server: procedure sp_Prodazba_Boi_Golemini, sales by colour and size
-- (a-prod_poboigol, PodgEvidF "PROD"; IzvMater.ProdPoBoi): the outgoing items of invoices and
-- receipts (TipDok DaliFin or DaliFisc 'D') of unit @Sifra_OE or of the units of group @Koi_OE
-- (SGrOrg), dated @Datum_Od to @Datum_Do, articles @Sifra_Art_Od to @Sifra_Art_Do, group @Sifra_Gr
-- and subgroup @Sifra_Podg (NULL: any), by article, colour and size, which the item's lot carries
-- as "article colour:size" (BazaMagStavr.OdLot_BojaGol).
SELECT Sifra_Art, ImeArt, EdMera, Boja, Golemina, SUM(Kolic) AS Kolic, ROUND(SUM(Kolic * Cena), 2) AS Iznos
FROM (SELECT s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.Cena,
        substr(s.LotBr, instr(s.LotBr, ' ') + 1, instr(s.LotBr, ':') - instr(s.LotBr, ' ') - 1) AS Boja,
        substr(s.LotBr, instr(s.LotBr, ':') + 1) AS Golemina
    FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
        LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE s.VlIzl = 'I' AND (t.DaliFin = 'D' OR t.DaliFisc = 'D') AND instr(s.LotBr, ' ') > 1 AND instr(s.LotBr, ':') > instr(s.LotBr, ' ')
      AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
      AND (@Koi_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)) p
GROUP BY Sifra_Art, Boja, Golemina ORDER BY Sifra_Art, Boja, Golemina;
