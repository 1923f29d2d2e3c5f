-- Stand-in for SQL Server: procedure sp_MCSostojbaDatum (IzvMater.IzvMCSostojbaNaDatum, a-mcsostdat
-- under a-merchandise): the state at the clients' shops on a date: for each client and position the
-- last stored record (MCStavki) not after it, of a salesman (or the salesmen of group @Sif_GrPat,
-- SGrPat) and client.
SELECT date(s.Datum) AS Datum, s.Sifra_Pat, s.Sifra_Kup, k.ImeKup, s.Sif_MCPozicija, m.ImeMCPozicija,
       COALESCE(l.ImeMCLista, CAST(s.Vrednost AS TEXT)) AS Vrednost
FROM MCStavki s LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
LEFT JOIN MCKatPozicija m ON m.Sif_MCPozicija = s.Sif_MCPozicija
LEFT JOIN MCLista l ON l.Sif_MCPozicija = s.Sif_MCPozicija AND l.Br_MCLista = s.Br_MCLista
WHERE (@Sifra_Pat IS NULL OR s.Sifra_Pat = @Sifra_Pat)
  AND (@Sif_GrPat IS NULL OR s.Sifra_Pat IN (SELECT Sifra_Pat FROM SGrPat WHERE Sif_GrPat = rtrim(@Sif_GrPat))) AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND s.Datum = (SELECT MAX(v.Datum) FROM MCStavki v WHERE v.Sifra_Kup = s.Sifra_Kup AND v.Sif_MCPozicija = s.Sif_MCPozicija
                 AND (@Datum IS NULL OR date(v.Datum) <= date(@Datum)))
ORDER BY s.Sifra_Kup, s.Sif_MCPozicija;
