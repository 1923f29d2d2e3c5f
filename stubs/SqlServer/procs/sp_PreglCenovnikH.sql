-- Stand-in for SQL Server: procedure sp_PreglCenovnikH, the changes of clients' price lists
-- (a-preg_cenpokomint "Izm cenovnici", IzvMater.PreglIzmCenovnici): the kept changes (CenovnikH, one
-- row a changed price with its old values) made from @Datum_Od to @Datum_Do (the day of the change,
-- Datum; open ends when null), of price list @KojCenovnik and client @Sifra_Kup when given, with the
-- client's and the article's names; the articles by range, supplier account (@Kto, KatArt.kto), group,
-- subgroup, location, tariff and brand (@Sifra_Brand, KatArt.sifra_drg). @Sifra_ZBrand (a brand
-- group) has no table here.
SELECT h.Datum, h.Korisnik, h.KojCenovnik, h.Sifra_Kup, k.ImeKup, h.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       h.StaraCena, h.Cena, h.StarPopust, h.Popust, h.StaraSpeCena, h.SpeCena, h.StarSpePopust, h.SpePopust,
       h.PocDatum, h.KrajDatum, h.Aktiven
FROM CenovnikH h
LEFT JOIN Komint k ON k.Sifra_Kup = h.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = h.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Datum_Od IS NULL OR date(h.Datum) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(h.Datum) <= date(@Datum_Do))
  AND (@KojCenovnik IS NULL OR h.KojCenovnik = @KojCenovnik) AND (@Sifra_Kup IS NULL OR h.Sifra_Kup = @Sifra_Kup)
  AND (@Kto IS NULL OR a.kto = @Kto)
  AND (@Sifra_Art_Od IS NULL OR h.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR h.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
ORDER BY h.Datum, h.Sifra_Kup, h.Sifra_Art;
