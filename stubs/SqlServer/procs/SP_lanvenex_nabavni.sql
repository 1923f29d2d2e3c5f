-- Stand-in for SQL Server: procedure SP_lanvenex_nabavni @sifra_art, @sifra_oe, @imeart OUTPUT, @edmera OUTPUT,
-- @procosn OUTPUT, @sifra_tar OUTPUT, @nabcena OUTPUT, @nnabcena OUTPUT (UnvMater.NajdiNabcKomercSoa;
-- a-kartart's card by purchase prices on screen for one unit ("tek-nabcena"), a document copied from an
-- untaxed type to a taxed one, the work orders' material prices): the article's name, unit of measure,
-- tariff and its tax rate (KatArt, Tarifi.ProcOsn), and its purchase price in unit @sifra_oe: the price
-- of the unit's latest receipt item (Stavr VlIzl V, DokCena) and that price less its discount (Uces %),
-- both the catalogue's purchase price (KatArt.Nabavna) when the unit received none; return status 1 for
-- an unknown article.
SELECT MAX(a.ImeArt) AS imeart, MAX(a.EdMera) AS edmera, MAX(COALESCE(t.ProcOsn, 0)) AS procosn, MAX(a.Sifra_Tar) AS sifra_tar,
       COALESCE((SELECT s.DokCena FROM Stavr s WHERE s.Sifra_OE = CAST(@sifra_oe AS INTEGER) AND s.Sifra_Art = @sifra_art AND s.VlIzl = 'V'
                 ORDER BY s.Datum_Dok DESC, s.DokrID DESC, s.RBr DESC LIMIT 1), MAX(a.Nabavna), 0) AS nabcena,
       COALESCE((SELECT ROUND(s.DokCena * (1 - COALESCE(s.Uces, 0) / 100.0), 4) FROM Stavr s
                 WHERE s.Sifra_OE = CAST(@sifra_oe AS INTEGER) AND s.Sifra_Art = @sifra_art AND s.VlIzl = 'V'
                 ORDER BY s.Datum_Dok DESC, s.DokrID DESC, s.RBr DESC LIMIT 1), MAX(a.Nabavna), 0) AS nnabcena,
       CASE WHEN COUNT(a.Sifra_Art) = 0 THEN 1 ELSE 0 END AS RETURN_VALUE
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE a.Sifra_Art = @sifra_art;
