-- Stand-in for SQL Server: procedure sp_Razl_Kumul (a-kartart with "Razlceni" and a from-date,
-- IzvMater.KarticaArtikal): outputs @RazlikaNet and @RazlikaDan, the change of stock value that the
-- price changes (RazlCeni: Kolic x (KrajnaCena - PocetnaCena)) of article @Sifra_Art made in unit
-- @Sifra_OE (or those of the unit group @KoiOE; all when both are null) from @Datum_Od (from the start
-- when null) to @Datum_Do: without tax (the article's tariff taken out of the prices, which carry
-- it) and with it; NULL when there are none. @KumulTipRazlika ('N' from the card) picks nothing more.
SELECT ROUND(SUM(r.Kolic * (r.KrajnaCena - r.PocetnaCena) / (1 + IFNULL(t.ProcOsn, 0) / 100.0)), 4) AS RazlikaNet,
       ROUND(SUM(r.Kolic * (r.KrajnaCena - r.PocetnaCena)), 4) AS RazlikaDan
FROM RazlCeni r JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE r.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR r.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR r.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(r.Datum_Razl) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(r.Datum_Razl) <= date(@Datum_Do));
