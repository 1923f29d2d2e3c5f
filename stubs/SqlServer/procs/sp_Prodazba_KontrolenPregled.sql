-- Stand-in for SQL Server: procedure sp_Prodazba_KontrolenPregled (a-kontr_pregl_prom, PodgEvidF
-- "KON"): the control of the sales by colour and size: the outgoing items of invoices and receipts
-- (TipDok DaliFin or DaliFisc 'D') of unit @Sifra_OE or of the units of group @Koi_OE (SGrOrg) in
-- the period (NULL: any) whose lot carries no "article colour:size", so that sp_Prodazba_Boi_Golemini
-- cannot place them.
SELECT d.Sifra_oe, d.Sifra_dok, d.Broj_dok, date(d.Datum_dok) AS Datum_Dok, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.LotBr, s.Kolic,
    ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.VlIzl = 'I' AND (t.DaliFin = 'D' OR t.DaliFisc = 'D')
  AND NOT (instr(COALESCE(s.LotBr, ''), ' ') > 1 AND instr(COALESCE(s.LotBr, ''), ':') > instr(COALESCE(s.LotBr, ''), ' '))
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Koi_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
ORDER BY d.Sifra_oe, d.Datum_dok, d.Broj_dok, s.RBr;
