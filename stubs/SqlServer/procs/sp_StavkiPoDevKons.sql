-- Stand-in for SQL Server: procedure sp_StavkiPoDevKons (IzvMater.PecKonsDok, a-pec_konsdok): the items
-- of consignment document @Sifra_OE/@Sifra_Dok/@Broj_Kons (DevStavKons) with the article's name and
-- unit, the value in the currency and in denars.
SELECT s.Rbr, s.Sifra_Art, a.imeart AS ImeArt, a.Edmera AS EdMera, s.Kolic, s.DevCena, ROUND(s.Kolic * s.DevCena, 2) AS DevIznos,
       s.DenCena, ROUND(s.Kolic * s.DenCena, 2) AS DenIznos, s.PTar, s.POsn, s.Koleti, s.Bruto, s.Neto
FROM DevStavKons s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_Oe = @Sifra_OE AND s.Sifra_Dok = @Sifra_Dok AND s.Broj_Kons = @Broj_Kons
ORDER BY s.Rbr;
