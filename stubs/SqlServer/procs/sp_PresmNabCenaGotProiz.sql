-- Stand-in for SQL Server: procedure sp_PresmNabCenaGotProiz, the cost price of the products of
-- work orders @BrojRabN_Od to @BrojRabN_Do (or the one order @BrojRabN_Od) of unit @Sifra_OeRab:
-- the value of the materials its requisitions took (DokRabNal T: items' quantity by their purchase
-- price) over the quantity its receipts took in (DokRabNal P). @SamoPregl 'N' (a-presm-nabcen-gp)
-- writes that price on the receipts' items and the order's items; 'D' (a-pregnabcen-gp) lists the
-- orders whose receipts fall in @Datum_Od..@Datum_Do with the materials and the stored price, per
-- unit of the product or, with @SoVrednost 'D', for the whole quantity.
UPDATE Stavr SET
    NabCena = (SELECT round(x.Tros / x.Kolic, 4) FROM (
        SELECT (SELECT sum(s.Kolic * s.NabCena) FROM DokRabNal t JOIN Stavr s ON s.DokrID = t.DokrID
                WHERE t.RabNalID = p.RabNalID AND t.Tip_RabStav = 'T') AS Tros,
               (SELECT sum(s.Kolic) FROM DokRabNal t JOIN Stavr s ON s.DokrID = t.DokrID
                WHERE t.RabNalID = p.RabNalID AND t.Tip_RabStav = 'P') AS Kolic
        FROM DokRabNal p WHERE p.DokrID = Stavr.DokrID) x WHERE x.Kolic <> 0)
WHERE @SamoPregl = 'N' AND DokrID IN (
    SELECT p.DokrID FROM DokRabNal p JOIN RabNal r ON r.RabNalID = p.RabNalID
    WHERE p.Tip_RabStav = 'P' AND r.Sifra_oeRab = @Sifra_OeRab
      AND r.Broj_RabN BETWEEN @BrojRabN_Od AND COALESCE(@BrojRabN_Do, @BrojRabN_Od));
UPDATE Stavr SET Cena = NabCena, DokCena = NabCena, MagCena = NabCena
WHERE @SamoPregl = 'N' AND DokrID IN (
    SELECT p.DokrID FROM DokRabNal p JOIN RabNal r ON r.RabNalID = p.RabNalID
    WHERE p.Tip_RabStav = 'P' AND r.Sifra_oeRab = @Sifra_OeRab
      AND r.Broj_RabN BETWEEN @BrojRabN_Od AND COALESCE(@BrojRabN_Do, @BrojRabN_Od));
UPDATE StaRabNal SET Cena = COALESCE((SELECT s.NabCena FROM DokRabNal p JOIN Stavr s ON s.DokrID = p.DokrID
    WHERE p.RabNalID = StaRabNal.RabNalID AND p.Tip_RabStav = 'P' AND s.Sifra_Art = StaRabNal.Sifra_Art LIMIT 1), Cena)
WHERE @SamoPregl = 'N' AND RabNalID IN (SELECT RabNalID FROM RabNal WHERE Sifra_oeRab = @Sifra_OeRab
      AND Broj_RabN BETWEEN @BrojRabN_Od AND COALESCE(@BrojRabN_Do, @BrojRabN_Od));
SELECT r.Sifra_oeRab, r.Broj_RabN, r.Opis, max(d.Datum_dok) AS Datum_Dok, s.Sifra_Art, k.ImeArt, k.EdMera, sum(s.Kolic) AS Kolic,
       round((SELECT sum(m.Kolic * m.NabCena) FROM DokRabNal t JOIN Stavr m ON m.DokrID = t.DokrID
              WHERE t.RabNalID = r.RabNalID AND t.Tip_RabStav = 'T')
             / CASE WHEN @SoVrednost = 'D' THEN 1 ELSE sum(s.Kolic) END, 4) AS Surovini,
       round(CASE WHEN @SoVrednost = 'D' THEN sum(s.Kolic * s.NabCena) ELSE sum(s.Kolic * s.NabCena) / sum(s.Kolic) END, 4) AS NabCena
FROM RabNal r JOIN DokRabNal p ON p.RabNalID = r.RabNalID AND p.Tip_RabStav = 'P'
JOIN Dokr d ON d.DokrID = p.DokrID JOIN Stavr s ON s.DokrID = p.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE @SamoPregl = 'D' AND (@Sifra_OeRab IS NULL OR r.Sifra_oeRab = @Sifra_OeRab)
  AND (@BrojRabN_Od IS NULL OR r.Broj_RabN >= @BrojRabN_Od) AND (@BrojRabN_Do IS NULL OR r.Broj_RabN <= @BrojRabN_Do)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
GROUP BY r.RabNalID, s.Sifra_Art
HAVING sum(s.Kolic) <> 0
ORDER BY r.Sifra_oeRab, r.Broj_RabN, s.Sifra_Art;
