-- Stand-in for SQL Server: procedure sp_KonsignacijaKontrolenPregled, the control report of the buyers'
-- consignment stores (a-sost_kons "Kontrolen izv", IzvMater.SostKonsKontr): as sp_SostojbaNaKosignacija
-- (document types with TipDok 'S': what went out to the buyer counts in, what came back out), per buyer
-- and article, for every buyer or buyer @Sifra_Kup, object @Sifra_Obj and division @Sifra_Div when
-- given, documents dated @Datum_Od to @Datum_Do; the stock valued at the article's price (KatArt.Cena,
-- with its tariff's tax when @SoDanok is 'D') when a unit for prices (@Org_EdCeni) is given.
-- @DatumCena (the day of the prices) has no price history here to pick from.
SELECT d.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Vlez,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) AS Sostojba,
       CASE WHEN @Org_EdCeni IS NULL THEN 0
            ELSE IFNULL(a.Cena, 0) * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END END AS Cena,
       ROUND(SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END)
         * CASE WHEN @Org_EdCeni IS NULL THEN 0
                ELSE IFNULL(a.Cena, 0) * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END END, 2) AS Vrednost
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok AND td.TipDok = 'S'
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj) AND (@Sifra_Div IS NULL OR d.Sifra_Div = @Sifra_Div)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
GROUP BY d.Sifra_Kup, s.Sifra_Art
ORDER BY d.Sifra_Kup, s.Sifra_Art;
