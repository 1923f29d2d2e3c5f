-- Stand-in for SQL Server: procedure sp_sm_asort_dob @Sifra_Kup, @Sifra_Oe, @Sifra_Nar (UnvDM.AsortDobCel;
-- a-profak / a-nar_prod with Konfig DM5 D, the order's "whole assortment" button, cmdCelAsort): the
-- articles supplier @Sifra_Kup delivers, those of its purchase price lists in force today
-- (SMCenArtNab, a-sm-cenartnab; the latest per article), with the list's price and first discount,
-- the article's retail price, and what unit @Sifra_Oe sold of each (Stavr, out I) in each of the
-- last four weeks, Nedela1 the latest seven days up to today. @Sifra_Nar does not narrow it.
SELECT k.Sifra_Art AS sifra_art, k.ImeArt AS imeart, k.EdMera AS edmera, COALESCE(k.Nom, '') AS nom,
       COALESCE(k.alt_sifra, '') AS alt_sifra, COALESCE(t.ProcOsn, 0) AS posn, k.Sifra_Tar AS ptar,
       c.CenaNab AS Fakturna, COALESCE(c.RabatProc1, 0) AS RabatEff, COALESCE(k.MalCena, 0) AS ProdCena,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'I'
          AND julianday(date('now')) - julianday(date(s.Datum_Dok)) BETWEEN 0 AND 6) AS Nedela1,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'I'
          AND julianday(date('now')) - julianday(date(s.Datum_Dok)) BETWEEN 7 AND 13) AS Nedela2,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'I'
          AND julianday(date('now')) - julianday(date(s.Datum_Dok)) BETWEEN 14 AND 20) AS Nedela3,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.VlIzl = 'I'
          AND julianday(date('now')) - julianday(date(s.Datum_Dok)) BETWEEN 21 AND 27) AS Nedela4
FROM SMCenArtNab c JOIN KatArt k ON k.Sifra_Art = c.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE c.Sifra_Kup = @Sifra_Kup AND IFNULL(c.Aktiven, 'D') <> 'N'
  AND date(c.Vazi_Od) <= date('now') AND (c.Vazi_Do IS NULL OR date(c.Vazi_Do) >= date('now'))
  AND c.SMCenArtNabID = (SELECT c2.SMCenArtNabID FROM SMCenArtNab c2 WHERE c2.Sifra_Kup = c.Sifra_Kup AND c2.Sifra_Art = c.Sifra_Art
                           AND IFNULL(c2.Aktiven, 'D') <> 'N' AND date(c2.Vazi_Od) <= date('now') AND (c2.Vazi_Do IS NULL OR date(c2.Vazi_Do) >= date('now'))
                         ORDER BY c2.Vazi_Od DESC, c2.SMCenArtNabID DESC LIMIT 1)
ORDER BY k.Sifra_Art;
