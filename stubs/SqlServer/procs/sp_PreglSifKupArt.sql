-- Stand-in for SQL Server: procedure sp_PreglSifKupArt @Sifra_Kup (BazaAltSifArt, a-komart_altsif): the
-- client's stored codes of the articles with the articles' names; no rows, a client without them.
-- The report a-preg_komart (IzvMatic.PregKomSifArt) sends each filter, NULL when empty: the client
-- (every client's when NULL), the article range, group, subgroup, location and tariff, and the brand
-- @Sifra_Brand (KatArt.Sifra_drg; PodgKomSifArt places no brand field, so it comes NULL).
SELECT s.Sifra_Kup, s.Sifra_art, COALESCE(a.ImeArt, '') AS ImeArt, s.Sifra_Art_Kup, s.Prik_Fakt
FROM SifKupArt s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Art_Od IS NULL OR s.Sifra_art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Sifra_Brand IS NULL OR a.Sifra_drg = @Sifra_Brand)
ORDER BY s.Sifra_Kup, s.Sifra_art;
