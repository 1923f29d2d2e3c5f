-- Stand-in for SQL Server: procedure sp_Pregled_Narac_Art_MTRX (IzvMater.AnalNaracki.vb AnalNaracki;
-- a-anal_naracki "Po art" with Konfig BO_Dob D, output Ekran): the ordered articles against the
-- orders' partners, one row per article and partner with the quantity and value (after the items'
-- discount) summed over the stored orders (Naracki, StaNaracki) the filters pick: order type, unit
-- (@Sifra_OE or the list @KoiOE), number, order and delivery dates, partner, object, the type's
-- direction (@VlIzl), agent, article range, group and subgroup, @Realiz (D realised, N open, S all).
SELECT s.Sifra_Art, a.ImeArt, a.EdMera, n.Sifra_Kup, k.ImeKup, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0)), 2) AS Iznos, COUNT(DISTINCT n.NarID) AS BrNar
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE (@Sifra_Nar IS NULL OR ',' || @Sifra_Nar || ',' LIKE '%,' || n.Sifra_nar || ',%')
  AND (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || n.Sifra_oe || ',%')
  AND (@Broj_Nar_Od IS NULL OR n.Broj_nar >= @Broj_Nar_Od) AND (@Broj_Nar_Do IS NULL OR n.Broj_nar <= @Broj_Nar_Do)
  AND (@Datum_Nar_Od IS NULL OR n.Datum_nar >= date(@Datum_Nar_Od)) AND (@Datum_Nar_Do IS NULL OR n.Datum_nar < date(@Datum_Nar_Do, '+1 day'))
  AND (@Datum_Ispor_Od IS NULL OR n.Dat_Isporaka >= date(@Datum_Ispor_Od)) AND (@Datum_Ispor_Do IS NULL OR n.Dat_Isporaka < date(@Datum_Ispor_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR n.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR n.Sifra_Obj = @Sifra_Obj)
  AND (@VlIzl IS NULL OR t.VlIzl = @VlIzl) AND (@Sifra_Pat IS NULL OR n.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR a.Sifra_Podg IN (SELECT p.Sifra_Podg FROM Podgrupi p WHERE p.Sifra_Gr = @Sifra_Gr))
  AND (@Realiz IS NULL OR @Realiz = 'S' OR IFNULL(n.Realiziran, 'N') = @Realiz)
GROUP BY s.Sifra_Art, n.Sifra_Kup
ORDER BY s.Sifra_Art, n.Sifra_Kup;
