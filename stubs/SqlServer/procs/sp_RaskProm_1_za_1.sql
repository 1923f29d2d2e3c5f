-- Stand-in for SQL Server: procedure sp_RaskProm_1_za_1 (a-raskn-promet with Konfig Dokr_100_Po_Smetki 'D',
-- ObrRasknProm: the register's documents are single bills): as sp_RaskPromet, but one for one: each bill
-- of @Za_Datum of unit @Sifra_Oe (NULL: every unit of a group that sells by norms) not yet blocked, of a
-- type that may be broken down (TipDok MozeRasknKaf 'D') and whose articles all have a norm (GSostav)
-- there, becomes an issue of its own ('I', the bill's issue type Sifra_Dok_Raskn, from the unit's first
-- unit of materials, GotovSurovOrg, else the unit itself, under the next numbers in the bills' order), its
-- materials at the purchase price; each bill is tied to its issue (DokRaskn) and blocked. @Greska 0.
CREATE TEMP TABLE IF NOT EXISTS Raskn1za1 (DokrID INT, Mat INT, Tip INT, Broj INT);
DELETE FROM temp.Raskn1za1;
INSERT INTO temp.Raskn1za1
SELECT b.DokrID, b.Mat, b.Tip,
    COALESCE((SELECT MAX(x.Broj_dok) FROM Dokr x WHERE x.Sifra_oe = b.Mat AND x.Sifra_dok = b.Tip), 0) + ROW_NUMBER() OVER (PARTITION BY b.Mat, b.Tip ORDER BY b.DokrID)
FROM (SELECT d.DokrID, COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe) AS Mat,
        CAST(td.Sifra_Dok_Raskn AS INT) AS Tip
    FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok
    WHERE date(d.Datum_dok) = date(@Za_Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
      AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND d.Sifra_oe IN (SELECT x.Sifra_OE FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE o.GotovPro = 'D')))
      AND NOT EXISTS (SELECT 1 FROM Stavr s WHERE s.DokrID = d.DokrID AND NOT EXISTS (SELECT 1 FROM GSostav n JOIN SGrOrg x ON x.Sif_GrOrg = n.Sif_GrOrg
          JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D' AND n.Sifra_Art = s.Sifra_Art))) b;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Identif_Br, Datum_dok, DanDokCena, DanMagCena, Pec_Fisc)
SELECT Mat, Tip, Broj, 'I', '1', 10, 0, 'raskn.1za1', date(@Za_Datum), 'N', 'N', 0 FROM temp.Raskn1za1;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT r.DokrID, r.Sifra_oe, r.Sifra_dok, r.Broj_dok, ROW_NUMBER() OVER (PARTITION BY r.DokrID ORDER BY m.Sifra_Sur), r.Datum_dok, m.Sifra_Sur, 'I', m.Kolic,
    k.Nabavna, k.Nabavna, k.Nabavna, k.Nabavna, COALESCE(t.ProcOsn, 0), k.Sifra_Tar, 0, 'N'
FROM (SELECT b.Mat, b.Tip, b.Broj, n.Sifra_Sur, ROUND(SUM(s.Kolic * n.Kolicina / COALESCE(NULLIF(n.Za_Kolku, 0), 1)), 4) AS Kolic
      FROM temp.Raskn1za1 b JOIN Dokr d ON d.DokrID = b.DokrID JOIN Stavr s ON s.DokrID = b.DokrID
      JOIN GSostav n ON n.Sifra_Art = s.Sifra_Art
          AND n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D')
      GROUP BY b.Mat, b.Tip, b.Broj, n.Sifra_Sur) m
    JOIN Dokr r ON r.Sifra_oe = m.Mat AND r.Sifra_dok = m.Tip AND r.Broj_dok = m.Broj
    LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Sur LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar;
INSERT INTO DokRaskn (DokrID_Orig, DokrID_Rezul)
SELECT b.DokrID, r.DokrID FROM temp.Raskn1za1 b JOIN Dokr r ON r.Sifra_oe = b.Mat AND r.Sifra_dok = b.Tip AND r.Broj_dok = b.Broj;
UPDATE Dokr SET Blokiran = 'D' WHERE DokrID IN (SELECT DokrID FROM temp.Raskn1za1);
SELECT 0 AS Greska;
