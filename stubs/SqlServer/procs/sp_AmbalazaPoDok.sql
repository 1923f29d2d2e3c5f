-- Stand-in for SQL Server: procedure sp_AmbalazaPoDok, the packaging of one document, printed under
-- it (Konfig PrikAmbal D: IzvMater.FakturaKalkulacija, IzvMater.TovarenList): per packaging article
-- (the packaging catalogue, KatAmb) the pieces the items of document @Sifra_OE/@Sifra_Dok/@Broj_Dok
-- are packed in: an item's own count of packages (Stavr.BrAmbal), else its quantity over what one
-- package holds (KatAmb.SodrziArt), by its article's packaging (KatArt.Sifra_Amb). With @DaliAmbOdDok
-- 'D' (Konfig AmbalPoDok) the packaging is the document's own packaging items instead. @DaliZbDok 'D'
-- takes the delivery notes a collective invoice of those keys gathers (DokrZbSta).
WITH d AS (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok
               AND IFNULL(@DaliZbDok, 'N') <> 'D'
           UNION SELECT DokrID FROM DokrZbSta WHERE Sifra_OE = @Sifra_OE AND Sifra_Dok = @Sifra_Dok AND Broj_Dok = @Broj_Dok
               AND @DaliZbDok = 'D'),
p AS (SELECT a.Sifra_Amb, CASE WHEN IFNULL(s.BrAmbal, 0) <> 0 THEN s.BrAmbal
                               WHEN IFNULL(a.SodrziArt, 0) <> 0 THEN (s.Kolic + a.SodrziArt - 1) / a.SodrziArt ELSE 0 END AS Kolic
      FROM Stavr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art JOIN KatAmb a ON a.Sifra_Amb = k.Sifra_Amb
      WHERE s.DokrID IN (SELECT DokrID FROM d) AND IFNULL(@DaliAmbOdDok, 'N') <> 'D'
      UNION ALL
      SELECT a.Sifra_Amb, s.Kolic FROM Stavr s JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
      WHERE s.DokrID IN (SELECT DokrID FROM d) AND @DaliAmbOdDok = 'D')
SELECT p.Sifra_Amb, a.ImeAmb, CAST(SUM(p.Kolic) AS INTEGER) AS Kolic, ROUND(SUM(p.Kolic) * IFNULL(a.Tezina_Amb, 0), 3) AS Tezina,
       a.Povratna
FROM p JOIN KatAmb a ON a.Sifra_Amb = p.Sifra_Amb
GROUP BY p.Sifra_Amb
HAVING SUM(p.Kolic) <> 0
ORDER BY p.Sifra_Amb;
