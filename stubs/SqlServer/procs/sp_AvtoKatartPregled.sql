-- Stand-in for SQL Server: procedure sp_AvtoKatartPregled (a-pregart where Konfig sifavtodel is D, the
-- catalogue of parts grouped by group, supplier or brand and subgroup; PodgArt -> IzvMatic.SifArt): per
-- article (KatArt) its code, name, unit, subgroup and group with their names, brand (DrgPodel), supplier
-- (Kto, Komint), producer, alternative code, barcode, retail price and location. Filters: the code range
-- @Sif_Art_Od/@Sif_Art_Do, subgroup, group, tax, location, supplier @Kto, brand @Sifra_Drg, hierarchy,
-- for-PDA and the divisions Drugo1..7; @Podred IME/BRAND/GRUPA/PODGRUPA/ASIFRA orders by that column,
-- otherwise by code.
SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, a.Sifra_Podg AS Sifra_Podg, IFNULL(p.Ime_Podg, '') AS Ime_Podg,
       IFNULL(p.Sifra_Gr, '') AS Sifra_Gr, IFNULL(g.Ime_Gr, '') AS Ime_Gr, a.Sifra_Drg AS Sifra_Drg, IFNULL(b.Ime, '') AS ImeBrand,
       IFNULL(a.Kto, '') AS Kto, IFNULL(d.ImeKup, '') AS ImeDob, IFNULL(a.Proizvoditel, '') AS Proizvoditel,
       IFNULL(a.Alt_Sifra, '') AS Alt_Sifra, IFNULL(a.Nom, '') AS Nom, a.MalCena AS Cena, IFNULL(a.Lokacija, '') AS Lokacija
FROM KatArt a
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr
LEFT JOIN DrgPodel b ON b.Sifra_Drg = a.Sifra_Drg
LEFT JOIN Komint d ON d.Sifra_Kup = a.Kto
WHERE (@Sif_Art_Od IS NULL OR a.Sifra_Art >= @Sif_Art_Od) AND (@Sif_Art_Do IS NULL OR a.Sifra_Art <= @Sif_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Drg IS NULL OR a.Sifra_Drg = @Sifra_Drg)
  AND (@Sifra_KHier IS NULL OR a.Sifra_KHier = @Sifra_KHier)
  AND (@VoPDA IS NULL OR a.VoPDA = @VoPDA)
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2)
  AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4)
  AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
ORDER BY CASE @Podred WHEN 'IME' THEN a.ImeArt WHEN 'BRAND' THEN a.Sifra_Drg WHEN 'GRUPA' THEN p.Sifra_Gr
         WHEN 'PODGRUPA' THEN a.Sifra_Podg WHEN 'ASIFRA' THEN a.Alt_Sifra ELSE a.Sifra_Art END, a.Sifra_Art;
