-- Stand-in for SQL Server: procedure sp_Katart_Pregled, the article catalogue (a-pregart, PodgArt
-- "Pregl" -> IzvMatic.SifArt, layout crPrKatart): per article (KatArt) its code, name, unit, tax,
-- subgroup with its group, brand, alternative code, barcode, price, location and supplier.
-- Filters: the code range @Od/@Do, subgroup (@PocnuvaSo 'D': the subgroups starting with the first
-- @KolkuMesta characters of @Sifra_Podg), group, tax, location, supplier @Kto, brand @Sifra_Drg,
-- division, hierarchy, active, seasonal, promotional, for-PDA and the divisions Drugo1..7; the
-- articles added from @DatDodOd to @DatDodDo (by Datum_Art_Poc, which a new article gets as the day
-- it is made) and changed from @DatIzmOd to @DatIzmDo (by Datum_Cena, which BazaArtikl sets to the
-- day of every save).
-- @Podred IME/BRAND/GRUPA/PODGRUPA/ASIFRA orders by that column, otherwise by code.
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.Sifra_Tar, a.Sifra_Podg, IFNULL(p.Ime_Podg, '') AS Ime_Podg,
       IFNULL(p.Sifra_Gr, '') AS Sifra_Gr, a.Sifra_Drg, IFNULL(a.Alt_Sifra, '') AS Alt_Sifra,
       IFNULL(a.Nom, '') AS Nom, a.Cena, IFNULL(a.Lokacija, '') AS Lokacija, IFNULL(a.Kto, '') AS Kto,
       IFNULL(a.Aktiven, 'D') AS Aktiven
FROM KatArt a LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Od IS NULL OR a.Sifra_Art >= @Od) AND (@Do IS NULL OR a.Sifra_Art <= @Do)
  AND (@Sifra_Podg IS NULL OR (IFNULL(@PocnuvaSo, 'N') = 'D'
       AND substr(a.Sifra_Podg, 1, CAST(@KolkuMesta AS INT)) = substr(@Sifra_Podg, 1, CAST(@KolkuMesta AS INT)))
       OR (IFNULL(@PocnuvaSo, 'N') <> 'D' AND a.Sifra_Podg = @Sifra_Podg))
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Drg IS NULL OR a.Sifra_Drg = @Sifra_Drg) AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div)
  AND (@Sifra_KHier IS NULL OR a.Sifra_KHier = @Sifra_KHier)
  AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
  AND (@Sezonski IS NULL OR IFNULL(a.Sezonski, 'N') = @Sezonski)
  AND (@Promotiven IS NULL OR IFNULL(a.Promotiven, 'N') = @Promotiven)
  AND (@VoPDA IS NULL OR a.VoPDA = @VoPDA)
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2)
  AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4)
  AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
  AND (@DatDodOd IS NULL OR date(a.Datum_Art_Poc) >= date(@DatDodOd)) AND (@DatDodDo IS NULL OR date(a.Datum_Art_Poc) <= date(@DatDodDo))
  AND (@DatIzmOd IS NULL OR date(a.Datum_Cena) >= date(@DatIzmOd)) AND (@DatIzmDo IS NULL OR date(a.Datum_Cena) <= date(@DatIzmDo))
ORDER BY CASE @Podred WHEN 'IME' THEN a.ImeArt WHEN 'BRAND' THEN a.Sifra_Drg WHEN 'GRUPA' THEN p.Sifra_Gr
         WHEN 'PODGRUPA' THEN a.Sifra_Podg WHEN 'ASIFRA' THEN a.Alt_Sifra ELSE a.Sifra_Art END, a.Sifra_Art;
