-- Stand-in for SQL Server: procedure sp_PreglAktivnosti, the activities of the units by day
-- (a-aktivnosti, IzvMater.Aktivnosti): the sales (Prodazba, the value with tax of the stored
-- material documents of the types @TipDokProd, or of every outgoing one; BrDok how many) and the
-- buyers' payments (Naplata, the credit of the financial documents of the types @TipDokNapl, or
-- of every buyer's one) of unit @Sifra_OE or the units @KoiOE between @Datum_Od and @Datum_Do;
-- @GrArt limits the sales to those article groups.
SELECT x.Sifra_OE, o.ImeOrg, x.Datum, SUM(x.Prodazba) AS Prodazba, SUM(x.BrDok) AS BrDok, SUM(x.Naplata) AS Naplata
FROM (SELECT a.Sifra_OE, date(a.Datum_Dok) AS Datum, SUM(a.Iznos + a.Danok) AS Prodazba, COUNT(DISTINCT a.DokrID) AS BrDok, 0 AS Naplata
      FROM AnalStavr a
      WHERE a.Sifra_Art IS NOT NULL
        AND ((@TipDokProd IS NULL AND a.VlIzl = 'I') OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
        AND (@GrArt IS NULL OR instr(@GrArt, a.Sifra_Gr) > 0)
        AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok <= @Datum_Do)
      GROUP BY a.Sifra_OE, date(a.Datum_Dok)
      UNION ALL
      SELECT f.Sifra_OE, date(f.Datum_Dok), 0, 0, SUM(f.Pobaruva)
      FROM ANFINDOK f
      WHERE ((@TipDokNapl IS NULL AND f.Sifra_Za = '1' AND f.Pobaruva <> 0) OR ',' || @TipDokNapl || ',' LIKE '%,' || f.Sifra_Dok || ',%')
        AND (@Datum_Od IS NULL OR f.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR f.Datum_Dok <= @Datum_Do)
      GROUP BY f.Sifra_OE, date(f.Datum_Dok)) x
LEFT JOIN OrgEd o ON o.Sifra_OE = x.Sifra_OE
WHERE (@Sifra_OE IS NULL OR x.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || x.Sifra_OE || ',%')
GROUP BY x.Sifra_OE, x.Datum
ORDER BY x.Sifra_OE, x.Datum;
