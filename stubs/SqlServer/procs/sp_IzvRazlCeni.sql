-- Stand-in for SQL Server: procedure sp_IzvRazlCeni, the price changes of org unit @Sifra_OE
-- (PecEtik's labels of changed prices, ObrRazlCeniZagl's list): the RazlCeni rows of the change
-- types named in @Sifra_Razl ("'902','903'" or "902,903,904"), on the dates @Datum_Od to
-- @Datum_Do and for the articles @Sifra_Art_Od to @Sifra_Art_Do when given; @ZgolNam 'Z' keeps
-- the raised prices, 'N' the lowered ones. Each row carries the article's names, barcode (Nom)
-- and declaration. The price-change report (a-izv_prom_ceni, IzvMater.IzvRazlCeni) also gives the
-- units @KoiOE ("1,2") instead of one, the group and subgroup, and reads the date and the change
-- of the stock's value (Razlika). The newer label screen (PecEtikNov, a-pec_lab_razl2) also reads
-- the second alternative name and the subgroup's name. The report's stock choice @KoiArt keeps the
-- changes whose quantity is not zero (R), positive (P), negative (N) or zero (E), S all; @Podred
-- orders by name (A) or date (D), otherwise by code.
-- Left alone: @Sifra_Kup, @Lokacija, @Sifra_Oper, @Orig_Dok, @Orig_Broj_Od, @Orig_Broj_Do,
-- @SamoAkcProd (RazlCeni keeps no client, location, operator, source document or promotion),
-- @SoDanok, @SoStavki, @VratiKup (the layout's captions and columns: the template reads them).
SELECT r.RDokID, r.Sifra_Razl, r.Broj_Razl, r.Broj_TrgKniga, r.Sifra_Art, a.ImeArt, a.ImeArt2,
       a.Nom AS Nomen, r.Kolic, r.PocetnaCena, r.KrajnaCena, a.DogCena, a.Alt_Ime, a.DeklArt,
       a.ImaKomerc, r.Datum_Razl, ROUND(r.Kolic * (r.KrajnaCena - r.PocetnaCena), 2) AS Razlika,
       IFNULL(a.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(p.Ime_Podg, '') AS Ime_Podg
FROM RazlCeni r JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) OR (@Sifra_OE IS NULL AND ',' || @KoiOE || ',' LIKE '%,' || r.Sifra_OE || ',%'))
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND instr(@Sifra_Razl, r.Sifra_Razl) > 0
  AND (@Datum_Od IS NULL OR date(r.Datum_Razl) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(r.Datum_Razl) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR r.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR r.Sifra_Art <= @Sifra_Art_Do)
  AND (@ZgolNam IS NULL OR (@ZgolNam = 'Z' AND r.KrajnaCena > r.PocetnaCena) OR (@ZgolNam = 'N' AND r.KrajnaCena < r.PocetnaCena))
  AND (IFNULL(@KoiArt, 'S') = 'S' OR (@KoiArt = 'R' AND r.Kolic <> 0) OR (@KoiArt = 'P' AND r.Kolic > 0)
    OR (@KoiArt = 'N' AND r.Kolic < 0) OR (@KoiArt = 'E' AND r.Kolic = 0))
ORDER BY CASE @Podred WHEN 'A' THEN a.ImeArt WHEN 'D' THEN r.Datum_Razl END, r.Sifra_Art, r.RDokID;
