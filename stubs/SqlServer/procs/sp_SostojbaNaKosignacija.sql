-- Stand-in for SQL Server: procedure sp_SostojbaNaKosignacija (a-sost_kons, IzvMater.SostKons): a buyer's
-- consignment store (document types with TipDok 'S'): per article what went into it (Vlez, outgoing
-- documents to the buyer), what came back (Izlez) and what is left, valued at the article's price
-- (@SoDanok 'D' with its tariff's tax) when prices are asked for by a unit (@Org_EdCeni); the
-- documents of division @Sifra_Div when given. @CenaNaDat and @DatumCena (the price on a day) have
-- no price history here to pick from, as in sp_KonsignacijaKontrolenPregled.
SELECT s.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Vlez,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) AS Sostojba,
       CASE WHEN @Org_EdCeni IS NULL THEN 0
            ELSE IFNULL(a.Cena, 0) * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END END AS Cena,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END)
         * CASE WHEN @Org_EdCeni IS NULL THEN 0
                ELSE IFNULL(a.Cena, 0) * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END END AS Vrednost
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok AND td.TipDok = 'S'
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE d.Sifra_Kup = @Sifra_Kup
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj) AND (@Sifra_Div IS NULL OR d.Sifra_Div = @Sifra_Div)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
GROUP BY s.Sifra_Art
ORDER BY s.Sifra_Art;
