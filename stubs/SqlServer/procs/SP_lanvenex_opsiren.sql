-- Stand-in for SQL Server: procedure SP_lanvenex_opsiren @sifra_art, @sifra_oe and its outputs
-- (UnvMater.NajdiCeniITar): the article's name, unit, tariff and rate, prices and other settings
-- from KatArt and Tarifi (cena the unit's current price: its price change saved last, RazlCeni, else
-- KatArt.Cena), whether the unit's prices include tax (OrgEd.CeniSoDanok), and the
-- quantities in (vlez) and out (izlez) of the article in the unit from the stored items (Stavr).
-- Returns 1 when the article is not stored, so the outputs are not taken.
-- @sifra_oe1..@sifra_oe3 are never sent to it: MaskDGen sends them only to SP_lanvenex_opsiren4
-- (Konfig ZalZbirenMag D or 2).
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
       CASE WHEN k.Sifra_Art IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN KatArt k ON k.Sifra_Art = @sifra_art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar;
