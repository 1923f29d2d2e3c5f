-- Stand-in for SQL Server: procedure sp_PreglRazlFix, the changes of fixed prices (a-prom_fix_ceni,
-- IzvMater.PromFixCeni): the RazlFix rows holding from @Datum_Od up to before @Datum_Do, of the
-- articles @Sifra_Art_Od to @Sifra_Art_Do, the subgroup, the article's location and supplier (@Kto),
-- of price @Tip when given; @ZgolNam 'Z' the raised prices, 'N' the lowered ones. @Podred groups by
-- article ('S'), supplier ('D') or subgroup ('P'): the group's code is Grupa. @Sif_GrOrg (the group of
-- units whose fixed prices) selects nothing: the stand-in's RazlFix keeps no group of units.
SELECT r.Sifra_Art, a.ImeArt, a.EdMera, r.Datum_VaziOd, r.TIP AS Tip, r.Stara_Cena, r.Nova_Cena,
       r.Nova_Cena - r.Stara_Cena AS Razlika, a.Sifra_Podg, p.Ime_Podg, a.Kto, k.ImeKup,
       CASE @Podred WHEN 'D' THEN a.Kto WHEN 'P' THEN a.Sifra_Podg ELSE '' END AS Grupa
FROM RazlFix r JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg LEFT JOIN Komint k ON k.Sifra_Kup = a.Kto
WHERE (@Datum_Od IS NULL OR r.Datum_VaziOd >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR r.Datum_VaziOd < date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR r.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR r.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
  AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Tip IS NULL OR r.TIP = @Tip)
  AND (@ZgolNam IS NULL OR (@ZgolNam = 'Z' AND r.Nova_Cena > r.Stara_Cena) OR (@ZgolNam = 'N' AND r.Nova_Cena < r.Stara_Cena))
ORDER BY Grupa, r.Sifra_Art, r.Datum_VaziOd;
