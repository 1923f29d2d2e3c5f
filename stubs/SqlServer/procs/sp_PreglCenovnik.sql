-- Stand-in for SQL Server: procedure sp_PreglCenovnik, a client's price list (BazaCenovnik reads
-- the rows and the header columns KojCenovnik, Aktiven, SImeVal, DanCeni) and the price-list
-- report (IzvMater.PrCenPoKomint) with its filters; an empty filter comes as NULL.
SELECT c.Sifra_Kup, k.ImeKup, c.Sifra_Art AS Sifra_art, a.ImeArt, a.EdMera AS Edmera, a.Nom AS BarKod,
       c.Cena, c.Popust, c.SpeCena, c.SpePopust, c.PocDatum, c.KrajDatum, COALESCE(a.Tezina, 0) AS Tezina,
       c.PopustGot, a.Kto, a.Nabavna, a.Cena AS KatCena, c.KojCenovnik, c.Aktiven, c.SImeVal, c.DanCeni,
       a.Sifra_Tar, a.Sifra_Podg, p.Sifra_Gr
FROM Cenovnik c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = c.Sifra_Kup LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_Kup IS NULL OR c.Sifra_Kup = @Sifra_Kup)
  AND (@KojCenovnik IS NULL OR c.KojCenovnik = @KojCenovnik)
  AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Art_Od IS NULL OR c.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR c.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
ORDER BY c.Sifra_Kup, c.Sifra_Art;
