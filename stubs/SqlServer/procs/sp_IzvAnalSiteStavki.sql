-- Stand-in for SQL Server: procedure sp_IzvAnalSiteStavki (IzvMater.IzvAnalMCStavki, a-mcpregtrans
-- under a-merchandise): the merchandisers' stored records (MCStavki) in the dates, of a salesman,
-- the salesmen of group @Sif_GrPat (SGrPat), position and client: each with the position and the
-- value found (its list's name, or the number).
SELECT date(s.Datum) AS Datum, s.Sifra_Pat, p.ImePat, s.Sifra_Kup, k.ImeKup, s.Sif_MCPozicija, m.ImeMCPozicija,
       COALESCE(l.ImeMCLista, CAST(s.Vrednost AS TEXT)) AS Vrednost
FROM MCStavki s LEFT JOIN Patnici p ON p.Sifra_Pat = s.Sifra_Pat LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
LEFT JOIN MCKatPozicija m ON m.Sif_MCPozicija = s.Sif_MCPozicija
LEFT JOIN MCLista l ON l.Sif_MCPozicija = s.Sif_MCPozicija AND l.Br_MCLista = s.Br_MCLista
WHERE (@DatumOd IS NULL OR date(s.Datum) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(s.Datum) <= date(@DatumDo))
  AND (@Sifra_Pat IS NULL OR s.Sifra_Pat = @Sifra_Pat)
  AND (@Sif_GrPat IS NULL OR s.Sifra_Pat IN (SELECT Sifra_Pat FROM SGrPat WHERE Sif_GrPat = @Sif_GrPat)) AND (@Sif_MCPoz IS NULL OR s.Sif_MCPozicija = @Sif_MCPoz)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
ORDER BY s.Datum, s.Sifra_Kup, s.Sif_MCPozicija;
