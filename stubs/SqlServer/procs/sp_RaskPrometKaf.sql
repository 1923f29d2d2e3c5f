-- Stand-in for SQL Server: procedure sp_RaskPrometKaf (a-raskn-promet with Konfig Dokr_100_Po_Smetki 'K',
-- ObrRasknProm: a cafe's turnover): as sp_RaskPromet, the bills of @Za_Datum of unit @Sifra_Oe (NULL:
-- every unit of a group that sells by norms) not yet blocked, of a type that may be broken down (TipDok
-- MozeRasknKaf 'D'), become one issue ('I') of the bills' issue type (Sifra_Dok_Raskn) from the unit's
-- first unit of materials (GotovSurovOrg, else the unit itself), under its next number; an article with
-- a norm (GSostav of the unit's group) goes out as its materials, one without (a drink sold as bought)
-- as itself, summed at the purchase price. The bills are tied to it (DokRaskn) and blocked. @Greska 0.
CREATE TEMP TABLE IF NOT EXISTS RasknKaf (DokrID INT, Mat INT, Tip INT);
DELETE FROM temp.RasknKaf;
INSERT INTO temp.RasknKaf
SELECT d.DokrID, COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe),
    CAST(td.Sifra_Dok_Raskn AS INT)
FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok
WHERE date(d.Datum_dok) = date(@Za_Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
  AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND d.Sifra_oe IN (SELECT x.Sifra_OE FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE o.GotovPro = 'D')));
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Identif_Br, Datum_dok, DanDokCena, DanMagCena, Pec_Fisc)
SELECT u.Mat, u.Tip, COALESCE((SELECT MAX(x.Broj_dok) FROM Dokr x WHERE x.Sifra_oe = u.Mat AND x.Sifra_dok = u.Tip), 0) + 1,
    'I', '1', 10, 0, 'raskn.kaf', date(@Za_Datum), 'N', 'N', 0
FROM (SELECT DISTINCT Mat, Tip FROM temp.RasknKaf) u;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT r.DokrID, r.Sifra_oe, r.Sifra_dok, r.Broj_dok, ROW_NUMBER() OVER (PARTITION BY r.DokrID ORDER BY m.Art), r.Datum_dok, m.Art, 'I', m.Kolic,
    k.Nabavna, k.Nabavna, k.Nabavna, k.Nabavna, COALESCE(t.ProcOsn, 0), k.Sifra_Tar, 0, 'N'
FROM (SELECT b.Mat, b.Tip, IFNULL(n.Sifra_Sur, s.Sifra_Art) AS Art,
             ROUND(SUM(CASE WHEN n.Sifra_Sur IS NULL THEN s.Kolic ELSE s.Kolic * n.Kolicina / COALESCE(NULLIF(n.Za_Kolku, 0), 1) END), 4) AS Kolic
      FROM temp.RasknKaf b JOIN Dokr d ON d.DokrID = b.DokrID JOIN Stavr s ON s.DokrID = b.DokrID
      LEFT JOIN GSostav n ON n.Sifra_Art = s.Sifra_Art
          AND n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D')
      GROUP BY b.Mat, b.Tip, IFNULL(n.Sifra_Sur, s.Sifra_Art)) m
    JOIN Dokr r ON r.Sifra_oe = m.Mat AND r.Sifra_dok = m.Tip AND r.Identif_Br = 'raskn.kaf' AND date(r.Datum_dok) = date(@Za_Datum)
        AND NOT EXISTS (SELECT 1 FROM Stavr e WHERE e.DokrID = r.DokrID)
    LEFT JOIN KatArt k ON k.Sifra_Art = m.Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar;
INSERT INTO DokRaskn (DokrID_Orig, DokrID_Rezul)
SELECT b.DokrID, r.DokrID FROM temp.RasknKaf b
    JOIN Dokr r ON r.Sifra_oe = b.Mat AND r.Sifra_dok = b.Tip AND r.Identif_Br = 'raskn.kaf' AND date(r.Datum_dok) = date(@Za_Datum)
        AND NOT EXISTS (SELECT 1 FROM DokRaskn w WHERE w.DokrID_Rezul = r.DokrID);
UPDATE Dokr SET Blokiran = 'D' WHERE DokrID IN (SELECT DokrID FROM temp.RasknKaf);
SELECT 0 AS Greska;
