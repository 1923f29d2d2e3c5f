-- Stand-in for SQL Server: procedure sp_AmbalazaPoKomint @Sifra_Art, @Sifra_Kup, @Sifra_Obj, @Datum_Od,
-- @Datum_Do (a-sost_ambalaza, IzvMater.SostAmb): the packaging (articles with Drugo5 2) each buyer holds:
-- issued on outgoing documents, returned on incoming ones, and the balance, in the period.
SELECT d.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izdadeno,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vrateno,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) AS Saldo,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) * IFNULL(a.Cena, 0) AS Vrednost
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art AND a.Drugo5 = 2
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_Kup IS NOT NULL
  AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art) AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
GROUP BY d.Sifra_Kup, s.Sifra_Art
ORDER BY d.Sifra_Kup, s.Sifra_Art;
