-- Stand-in for SQL Server: procedure sp_Ambalaza_PoOrged @Sifra_Oe, @KoiOE, @Sifra_Art, @Sifra_Kup,
-- @Sifra_Obj, @Datum_Dok_Od, @Datum_Dok_Do (a-spec_sostamb, IzvMater.SpecAmb): the packaging balance of
-- the buyers by org unit (a unit or a group of units): issued, returned and held.
SELECT d.Sifra_oe AS Sifra_Oe, o.ImeOrg, d.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izdadeno,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vrateno,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) AS Saldo
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art AND a.Drugo5 = 2
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
WHERE d.Sifra_Kup IS NOT NULL
  AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe)
  AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art) AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND (@Datum_Dok_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Dok_Do))
GROUP BY d.Sifra_oe, d.Sifra_Kup, s.Sifra_Art
ORDER BY d.Sifra_oe, d.Sifra_Kup, s.Sifra_Art;
