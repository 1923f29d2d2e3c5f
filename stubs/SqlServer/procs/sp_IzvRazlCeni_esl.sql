-- Stand-in for SQL Server: procedure sp_IzvRazlCeni_esl, the price changes of unit @Sifra_OE for the
-- articles that carry an electronic label there (ElekLabeli; a-razl-elek-labeli,
-- UnvMater.ElekLabeliRazl): the RazlCeni rows of the change types in @Sifra_Razl, on the dates
-- @Datum_Od to @Datum_Do and for the articles @Sifra_Art_Od to @Sifra_Art_Do when given; @ZgolNam
-- 'Z' keeps the raised prices, 'N' the lowered ones; with the label's address (IDLabela).
-- Left alone: @KoiOE (always NULL: @Sifra_OE is the unit), @Podred (always 'S': by code, as here),
-- @Sifra_Kup (RazlCeni keeps no client).
SELECT r.RDokID, r.Sifra_Razl, r.Broj_Razl, r.Sifra_Art, a.ImeArt, r.Kolic, r.PocetnaCena, r.KrajnaCena,
       r.Datum_Razl, e.AdrTaggy AS IDLabela
FROM RazlCeni r JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art
JOIN ElekLabeli e ON e.Sifra_OE = r.Sifra_OE AND e.Sifra_Art = r.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND instr(@Sifra_Razl, r.Sifra_Razl) > 0
  AND (@Datum_Od IS NULL OR date(r.Datum_Razl) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(r.Datum_Razl) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR r.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR r.Sifra_Art <= @Sifra_Art_Do)
  AND (@ZgolNam IS NULL OR (@ZgolNam = 'Z' AND r.KrajnaCena > r.PocetnaCena) OR (@ZgolNam = 'N' AND r.KrajnaCena < r.PocetnaCena))
ORDER BY r.Sifra_Art, r.RDokID;
