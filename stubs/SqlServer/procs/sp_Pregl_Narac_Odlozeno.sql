-- Stand-in for SQL Server: procedure sp_Pregl_Narac_Odlozeno @Sifra_Nar, @Sifra_OE, @Datum_Nar_Od,
-- @Datum_Nar_Do, @ZbirnoPoArt (a-pnar_odloz_ispor, IzvMater.PreglOdlozNarac): the items of the orders
-- of a unit and type taken in the period whose delivery date (Dat_Isporaka, else the expected date)
-- is later than the order date and that are not realized; @ZbirnoPoArt 'D' sums them by article.
SELECT CASE WHEN @ZbirnoPoArt = 'D' THEN NULL ELSE n.Broj_nar END AS Broj_Nar,
       CASE WHEN @ZbirnoPoArt = 'D' THEN NULL ELSE n.Datum_nar END AS Datum_Nar,
       CASE WHEN @ZbirnoPoArt = 'D' THEN NULL ELSE IFNULL(n.Dat_Isporaka, n.Dat_Ocek) END AS Dat_Isporaka,
       CASE WHEN @ZbirnoPoArt = 'D' THEN NULL ELSE n.Sifra_Kup END AS Sifra_Kup,
       CASE WHEN @ZbirnoPoArt = 'D' THEN NULL ELSE k.ImeKup END AS ImeKup,
       s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Kolic, SUM(s.Kolic * s.DokCena) AS Iznos
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar
  AND (@Datum_Nar_Od IS NULL OR date(n.Datum_nar) >= date(@Datum_Nar_Od)) AND (@Datum_Nar_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Nar_Do))
  AND date(IFNULL(n.Dat_Isporaka, n.Dat_Ocek)) > date(n.Datum_nar)
  AND IFNULL(n.Realiziran, 'N') <> 'D'
GROUP BY CASE WHEN @ZbirnoPoArt = 'D' THEN 0 ELSE n.NarID END, s.Sifra_Art
ORDER BY 1, 6;
