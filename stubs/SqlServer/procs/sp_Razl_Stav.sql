-- Stand-in for SQL Server: procedure sp_Razl_Stav (a-kartart with "Razlceni", IzvMater.KarticaArtikal:
-- the subreport of price changes on the card): the price changes (RazlCeni) of article @Sifra_Art in
-- unit @Sifra_OE (or those of the unit group @KoiOE; all when both are null) dated @Datum_Od to
-- @Datum_Do (open ends when null), each with the change of the stock's value (Razlika).
SELECT r.Datum_Razl, r.Sifra_Razl, r.Broj_Razl, r.Sifra_OE, r.Sifra_Art, r.Kolic, r.PocetnaCena, r.KrajnaCena,
       ROUND(r.Kolic * (r.KrajnaCena - r.PocetnaCena), 2) AS Razlika
FROM RazlCeni r
WHERE r.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR r.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR r.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(r.Datum_Razl) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(r.Datum_Razl) <= date(@Datum_Do))
ORDER BY r.Datum_Razl, r.Broj_Razl;
