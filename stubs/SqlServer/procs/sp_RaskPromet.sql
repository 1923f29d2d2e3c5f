-- Stand-in for SQL Server: procedure sp_RaskPromet (a-raskn-promet, ObrRasknProm): the day's
-- turnover of unit @Sifra_Oe (NULL: every unit of a group that sells by norms) broken down by
-- norms: its bills of @Za_Datum not yet blocked, of a type that may be broken down (TipDok
-- MozeRasknKaf 'D') and whose articles all have a norm (GSostav) there, become one issue ('I') of
-- the bills' issue type (Sifra_Dok_Raskn) from the unit's first unit of materials (GotovSurovOrg,
-- else the unit itself), under its next number, the materials summed at the purchase price; the
-- bills are tied to it (DokRaskn) and blocked. @Greska 0.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Identif_Br, Datum_dok, DanDokCena, DanMagCena, Pec_Fisc)
SELECT u.Mat, u.Tip, COALESCE((SELECT MAX(x.Broj_dok) FROM Dokr x WHERE x.Sifra_oe = u.Mat AND x.Sifra_dok = u.Tip), 0) + 1,
    'I', '1', 10, 0, 'raskn.prom', date(@Za_Datum), 'N', 'N', 0
FROM (SELECT DISTINCT COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe) AS Mat,
        CAST(td.Sifra_Dok_Raskn AS INT) AS Tip
    FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok
    WHERE date(d.Datum_dok) = date(@Za_Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
      AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND d.Sifra_oe IN (SELECT x.Sifra_OE FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE o.GotovPro = 'D')))
      AND NOT EXISTS (SELECT 1 FROM Stavr s WHERE s.DokrID = d.DokrID AND NOT EXISTS (SELECT 1 FROM GSostav n JOIN SGrOrg x ON x.Sif_GrOrg = n.Sif_GrOrg
          JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D' AND n.Sifra_Art = s.Sifra_Art))) u;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT r.DokrID, r.Sifra_oe, r.Sifra_dok, r.Broj_dok, ROW_NUMBER() OVER (PARTITION BY r.DokrID ORDER BY m.Sifra_Sur), r.Datum_dok, m.Sifra_Sur, 'I', m.Kolic,
    k.Nabavna, k.Nabavna, k.Nabavna, k.Nabavna, COALESCE(t.ProcOsn, 0), k.Sifra_Tar, 0, 'N'
FROM (SELECT COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe) AS Mat,
        CAST(td.Sifra_Dok_Raskn AS INT) AS Tip, n.Sifra_Sur, ROUND(SUM(s.Kolic * n.Kolicina / COALESCE(NULLIF(n.Za_Kolku, 0), 1)), 4) AS Kolic
    FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok JOIN Stavr s ON s.DokrID = d.DokrID
        JOIN GSostav n ON n.Sifra_Art = s.Sifra_Art
            AND n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D')
    WHERE date(d.Datum_dok) = date(@Za_Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
      AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND d.Sifra_oe IN (SELECT x.Sifra_OE FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE o.GotovPro = 'D')))
      AND NOT EXISTS (SELECT 1 FROM Stavr z WHERE z.DokrID = d.DokrID AND NOT EXISTS (SELECT 1 FROM GSostav q JOIN SGrOrg x ON x.Sif_GrOrg = q.Sif_GrOrg
          JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D' AND q.Sifra_Art = z.Sifra_Art))
    GROUP BY Mat, Tip, n.Sifra_Sur) m
    JOIN Dokr r ON r.Sifra_oe = m.Mat AND r.Sifra_dok = m.Tip AND r.Identif_Br = 'raskn.prom' AND date(r.Datum_dok) = date(@Za_Datum)
        AND NOT EXISTS (SELECT 1 FROM Stavr e WHERE e.DokrID = r.DokrID)
    LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Sur LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar;
INSERT INTO DokRaskn (DokrID_Orig, DokrID_Rezul)
SELECT d.DokrID, r.DokrID FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok
    JOIN Dokr r ON r.Identif_Br = 'raskn.prom' AND date(r.Datum_dok) = date(@Za_Datum) AND r.Sifra_dok = CAST(td.Sifra_Dok_Raskn AS INT)
        AND r.Sifra_oe = COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe)
        AND NOT EXISTS (SELECT 1 FROM DokRaskn w WHERE w.DokrID_Rezul = r.DokrID)
WHERE date(d.Datum_dok) = date(@Za_Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
  AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND d.Sifra_oe IN (SELECT x.Sifra_OE FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE o.GotovPro = 'D')))
  AND NOT EXISTS (SELECT 1 FROM Stavr z WHERE z.DokrID = d.DokrID AND NOT EXISTS (SELECT 1 FROM GSostav q JOIN SGrOrg x ON x.Sif_GrOrg = q.Sif_GrOrg
      JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D' AND q.Sifra_Art = z.Sifra_Art));
UPDATE Dokr SET Blokiran = 'D' WHERE DokrID IN (SELECT DokrID_Orig FROM DokRaskn);
SELECT 0 AS Greska;
