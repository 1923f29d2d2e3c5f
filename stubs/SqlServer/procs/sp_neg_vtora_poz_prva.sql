-- Stand-in for SQL Server: procedure sp_neg_vtora_poz_prva @Sifra_oe, @Sifra_Prim, @Sifra_Art_Od
-- (MaskDokr.ZemiSoKompenz, a-matdok: Alt+F4 in a new transfer, "up to an amount"): the articles
-- from @Sifra_Art_Od on that the giving unit @Sifra_oe has in stock (ZalihaPoz) and the receiving
-- unit @Sifra_Prim is short of (ZalihaNeg, below 0), from the stored items (ZalihaNivoa), with
-- the article's tax, catalogue, agreed and purchase prices.
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.sifra_tar AS Sifra_Tar, IFNULL(t.ProcOsn, 0) AS ProcOsn,
       p.Zaliha AS ZalihaPoz, n.Zaliha AS ZalihaNeg, a.Cena, a.dogcena AS Dogcena, a.Nabavna
FROM ZalihaNivoa p
JOIN ZalihaNivoa n ON n.Sifra_Art = p.Sifra_Art AND n.Sifra_OE = CAST(@Sifra_Prim AS INT)
JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.sifra_tar
WHERE p.Sifra_OE = CAST(@Sifra_oe AS INT) AND p.Zaliha > 0 AND n.Zaliha < 0
  AND p.Sifra_Art >= IFNULL(NULLIF(rtrim(@Sifra_Art_Od), ''), '')
ORDER BY p.Sifra_Art;
