-- Stand-in for SQL Server: procedure sp_Katart_BarKod, the barcode subreport of the article
-- catalogue (IzvMatic.SifArt, standard layout): the extra barcodes (ABARKOD) of the articles the main
-- list shows, with the same code range, subgroup (@PocnuvaSo 'D': the subgroups that start with
-- @Sifra_Podg, the count of characters not being sent here), group, tax, location, supplier, brand,
-- division, active and for-PDA filters and the days added (@DatDodOd/@DatDodDo, Datum_Art_Poc)
-- and changed (@DatIzmOd/@DatIzmDo, Datum_Cena). @Podred orders the main list; the barcodes are
-- shown under their article, by code.
SELECT b.Sifra_Art, b.Nom, b.ZaKolic
FROM ABARKOD b JOIN KatArt a ON a.Sifra_Art = b.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Od IS NULL OR a.Sifra_Art >= @Od) AND (@Do IS NULL OR a.Sifra_Art <= @Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg OR (@PocnuvaSo = 'D' AND a.Sifra_Podg LIKE @Sifra_Podg || '%'))
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Drg IS NULL OR a.Sifra_Drg = @Sifra_Drg) AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
  AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div) AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
  AND (@VoPDA IS NULL OR a.VoPDA = @VoPDA)
  AND (@DatDodOd IS NULL OR date(a.Datum_Art_Poc) >= date(@DatDodOd)) AND (@DatDodDo IS NULL OR date(a.Datum_Art_Poc) <= date(@DatDodDo))
  AND (@DatIzmOd IS NULL OR date(a.Datum_Cena) >= date(@DatIzmOd)) AND (@DatIzmDo IS NULL OR date(a.Datum_Cena) <= date(@DatIzmDo))
ORDER BY b.Sifra_Art, b.Nom;
