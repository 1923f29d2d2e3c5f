-- Stand-in for SQL Server: procedure sp_Pregled_LPopis @Sifra_OE, @Datum, @Datum_Do
-- (a-lista_popis, report crListaPopis): each count sheet of the counts of a unit (NULL for all)
-- dated @Datum..@Datum_Do, with its lines and counted quantity.
SELECT p.IDPopis, p.Sifra_Oe AS Sifra_OE, IFNULL(o.ImeOrg, '') AS ImeOrg, p.Datum, IFNULL(p.Opis, '') AS Opis,
       l.Broj AS BrojLista, COUNT(*) AS BrStavki, SUM(l.Popis) AS Kolic
FROM LPopis l JOIN Popis p ON p.IDPopis = l.IDPopis LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe
WHERE (@Sifra_OE IS NULL OR p.Sifra_Oe = @Sifra_OE)
  AND (@Datum IS NULL OR date(p.Datum) >= date(@Datum)) AND (@Datum_Do IS NULL OR date(p.Datum) <= date(@Datum_Do))
GROUP BY p.IDPopis, l.Broj
ORDER BY p.Datum, p.Sifra_Oe, l.Broj;
