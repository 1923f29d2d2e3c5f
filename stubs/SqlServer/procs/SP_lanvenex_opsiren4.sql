-- Stand-in for SQL Server: procedure SP_lanvenex_opsiren4 @sifra_art, @sifra_oe, @sifra_oe1..3 and
-- its outputs (an article typed into an order with Konfig grpzalnar1 or a summary warehouse,
-- MaskNarStavki; the article lookups of MaskDGen and MaskDokrStavki for summary warehouses): as
-- SP_lanvenex_opsiren, the article's data and its quantities in and out in unit @sifra_oe, and the
-- same quantities (vlez1..3, izlez1..3) with the price and whether prices include tax in each of
-- the further units @sifra_oe1..3 (0 or absent: none); each price the unit's own (its price change
-- saved last, RazlCeni, else KatArt.Cena). Returns 1 when the article is not stored.
SELECT k.ImeArt AS imeart, k.ImeArt2 AS imeart2, k.Lokacija, k.EdMera AS edmera, k.Alt_Ime AS alt_ime,
       k.Alt_Ime2 AS alt_ime2, k.Alt_EdMera AS alt_edmera, k.Kto AS kto, k.Proc_Marza AS proc_marza,
       k.SMatUsl AS smatusl, t.ProcOsn AS procosn,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe AND s.VlIzl = 'V') AS vlez,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe AND s.VlIzl = 'I') AS izlez,
       COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@sifra_oe AS INTEGER) AND r.Sifra_Art = k.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), k.Cena) AS cena, k.DogCena AS dogcena, k.MalCena AS malcena, k.GotCena AS gotcena, k.SpeCena AS specena,
       k.Fakturna AS fakturna, k.Nabavna AS nabavna, k.Nabavna AS nnabcena, k.Sifra_Tar AS sifra_tar,
       (SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = @sifra_oe) AS dancena, k.PopusMar AS popusmar,
       k.Sifra_Podg AS sifra_podg, k.ImaKomerc AS imakomerc, k.Tezina AS tezina, k.SpecRabat, k.SpecRabatOd,
       k.SpecRabatDo, k.RokKontrDali, k.PCena4, k.PCena5, k.PCena6, k.Sifra_Amb,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe1 AND s.VlIzl = 'V') AS vlez1,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe1 AND s.VlIzl = 'I') AS izlez1,
       COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@sifra_oe1 AS INTEGER) AND r.Sifra_Art = k.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), k.Cena) AS cena1, (SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = @sifra_oe1) AS dancena1,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe2 AND s.VlIzl = 'V') AS vlez2,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe2 AND s.VlIzl = 'I') AS izlez2,
       COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@sifra_oe2 AS INTEGER) AND r.Sifra_Art = k.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), k.Cena) AS cena2, (SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = @sifra_oe2) AS dancena2,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe3 AND s.VlIzl = 'V') AS vlez3,
       (SELECT COALESCE(SUM(s.Kolic), 0) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @sifra_oe3 AND s.VlIzl = 'I') AS izlez3,
       COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@sifra_oe3 AS INTEGER) AND r.Sifra_Art = k.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), k.Cena) AS cena3, (SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = @sifra_oe3) AS dancena3,
       CASE WHEN k.Sifra_Art IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN KatArt k ON k.Sifra_Art = @sifra_art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar;
