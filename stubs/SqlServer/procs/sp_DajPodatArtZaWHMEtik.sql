-- Stand-in for SQL Server: procedure sp_DajPodatArtZaWHMEtik, the GS1 logistic label of an
-- article's package (a-etik-rok-lot, PecEtikGS1): the article @Sifra_Art's code and name, the
-- barcode of the contained units (Content), the count of packages @Kolic (CountKol) and of units
-- (KolicEdMera: packages times the package's ZaKolic, ABarPak of @Sifra_KatPak), the lot @LotBr
-- (Batch), the expiry @Rok (YYMMDD, BestBefore), and the GS1-128 code of the package's barcode
-- (AI 01, 14 digits), the expiry (15) and the lot (10), plain (BarKod) and as printed (BarKodPrik).
-- @DaliMK 'N' (the screen's English script, optEng) gives the article's alternative name where it has one.
SELECT a.Sifra_Art, CASE WHEN @DaliMK = 'N' THEN COALESCE(NULLIF(a.alt_ime, ''), a.ImeArt) ELSE a.ImeArt END AS ImeArt, IFNULL(a.Nom, '') AS Content, CAST(@Kolic AS TEXT) AS CountKol,
       CAST(CAST(@Kolic * IFNULL(NULLIF(p.ZaKolic, 0), 1) AS INTEGER) AS TEXT) || ' ' || IFNULL(a.EdMera, '') AS KolicEdMera,
       IFNULL(@LotBr, '') AS Batch, IFNULL(@Rok, '') AS BestBefore,
       '01' || substr('00000000000000' || IFNULL(p.Nom, a.Nom), -14)
         || CASE WHEN IFNULL(@Rok, '') <> '' THEN '15' || @Rok ELSE '' END
         || CASE WHEN IFNULL(@LotBr, '') <> '' THEN '10' || @LotBr ELSE '' END AS BarKod,
       '(01)' || substr('00000000000000' || IFNULL(p.Nom, a.Nom), -14)
         || CASE WHEN IFNULL(@Rok, '') <> '' THEN '(15)' || @Rok ELSE '' END
         || CASE WHEN IFNULL(@LotBr, '') <> '' THEN '(10)' || @LotBr ELSE '' END AS BarKodPrik
FROM KatArt a
LEFT JOIN ABarPak p ON p.Sifra_Art = a.Sifra_Art AND p.Sifra_KatPak = @Sifra_KatPak
WHERE a.Sifra_Art = @Sifra_Art;
