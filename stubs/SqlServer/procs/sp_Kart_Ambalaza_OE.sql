-- Stand-in for SQL Server: procedure sp_Kart_Ambalaza_OE (a-kart_amboe, IzvMater.KartGAmb by unit): the
-- card of a packaging (KatAmb, moved on documents under its code as an article; @Sifra_Amb, @Povratna
-- 'D'/'N' only returnable or not) that unit @Sifra_OE (or the units of group @Koi_OE) moved with its
-- partners: one row a document of the period with what went out (Zadolz) and what came back
-- (Razdolz), @KojIzv 'D' the suppliers' side (what came in is Zadolz, only Sifra_Za 2), 'K' only the
-- buyers' documents; in the outputs the sums before the period (@PrethZadolz, @PrethRazdolz) and
-- @VoGamb, how many pieces make the group packaging. @VkluciAmbOdDok 'D' also counts the full packaging:
-- the packages (BrAmbal) of the goods' lines under the article's packaging (KatArt.Sifra_Amb).
-- @Sifra_Kup, @KupDob, @Amb_GAmb and @Sifra_Obj go only to the card by client (sp_Kart_Ambalaza).
WITH Dv AS (
    SELECT d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, d.Sifra_Kup, k.ImeKup, s.Sifra_Art AS Sifra_Amb, a.ImeAmb, a.VoGAmb,
           CASE WHEN (d.VlIzl = 'I') = (IFNULL(@KojIzv, '') <> 'D') THEN s.Kolic ELSE 0 END AS Zadolz,
           CASE WHEN (d.VlIzl = 'I') = (IFNULL(@KojIzv, '') <> 'D') THEN 0 ELSE s.Kolic END AS Razdolz
    FROM (SELECT DokrID, Sifra_Art, Kolic FROM Stavr
          UNION ALL SELECT g.DokrID, ka.Sifra_Amb, g.BrAmbal FROM Stavr g JOIN KatArt ka ON ka.Sifra_Art = g.Sifra_Art
          WHERE @VkluciAmbOdDok = 'D' AND IFNULL(g.BrAmbal, 0) <> 0) s
    JOIN Dokr d ON d.DokrID = s.DokrID
    JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
    LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
    WHERE d.Sifra_Kup IS NOT NULL
      AND (IFNULL(@KojIzv, '') NOT IN ('D', 'K') OR d.Sifra_Za = CASE WHEN @KojIzv = 'D' THEN '2' ELSE '1' END)
      AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
      AND (@Koi_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
      AND (@Sifra_Amb IS NULL OR s.Sifra_Art = @Sifra_Amb)
      AND (IFNULL(@Povratna, '') NOT IN ('D', 'N') OR IFNULL(a.Povratna, 'N') = @Povratna)
      AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do)))
SELECT p.Sifra_oe AS Sifra_OE, p.Sifra_dok AS Sifra_Dok, p.Broj_dok AS Broj_Dok, p.Datum_dok AS Datum_Dok, p.Sifra_Kup, p.ImeKup,
       p.Sifra_Amb, p.ImeAmb, p.Zadolz, p.Razdolz,
       (SELECT IFNULL(SUM(Zadolz), 0) FROM Dv WHERE @Datum_Od IS NOT NULL AND date(Datum_dok) < date(@Datum_Od)) AS PrethZadolz,
       (SELECT IFNULL(SUM(Razdolz), 0) FROM Dv WHERE @Datum_Od IS NOT NULL AND date(Datum_dok) < date(@Datum_Od)) AS PrethRazdolz,
       IFNULL(p.VoGAmb, 0) AS VoGamb
FROM Dv p
WHERE @Datum_Od IS NULL OR date(p.Datum_dok) >= date(@Datum_Od)
ORDER BY p.Datum_dok, p.Sifra_oe, p.Sifra_dok, p.Broj_dok;
