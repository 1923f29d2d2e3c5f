-- Stand-in for SQL Server: procedure sp_NerasknizeniStavki (a-nerask_stavki): the sold items
-- (outgoing, VlIzl 'I') of unit @Sifra_OE or of the units of group @Gr_Org, in the article range and
-- period (a NULL bound is open), whose article has no norm (GSostav) in any group of the unit that
-- sells by norms (GotovPro 'D'), so they cannot be broken down into materials.
SELECT s.Sifra_OE, o.ImeOrg, s.Sifra_Dok, s.Broj_Dok, date(s.Datum_Dok) AS Datum_Dok, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.Cena,
    ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Stavr s LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Gr_Org IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Gr_Org))
  AND s.Sifra_OE IN (SELECT x.Sifra_OE FROM SGrOrg x JOIN GrOrg g ON g.Sif_GrOrg = x.Sif_GrOrg WHERE g.GotovPro = 'D')
  AND NOT EXISTS (SELECT 1 FROM GSostav n JOIN SGrOrg x ON x.Sif_GrOrg = n.Sif_GrOrg WHERE x.Sifra_OE = s.Sifra_OE AND n.Sifra_Art = s.Sifra_Art)
  AND (@Sifra_ArtOd IS NULL OR s.Sifra_Art >= @Sifra_ArtOd) AND (@Sifra_ArtDo IS NULL OR s.Sifra_Art <= @Sifra_ArtDo)
  AND (@Datum_EvidOd IS NULL OR date(s.Datum_Dok) >= date(@Datum_EvidOd)) AND (@Datum_EvidDo IS NULL OR date(s.Datum_Dok) <= date(@Datum_EvidDo))
ORDER BY s.Sifra_OE, s.Datum_Dok, s.Broj_Dok, s.RBr;
