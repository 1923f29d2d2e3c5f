-- Stand-in for SQL Server: procedure sp_SumPreglRazlPopis @Sifra_OE, @Datum (a-manjak_poceni,
-- report crManjak): the processed count's shortage and surplus summed per price, quantities and
-- values, highest price first.
SELECT r.Cena, COUNT(*) AS BrArt,
       SUM(CASE WHEN r.Popis < r.KnigSost THEN r.KnigSost - r.Popis ELSE 0 END) AS KolKusok,
       SUM(CASE WHEN r.Popis > r.KnigSost THEN r.Popis - r.KnigSost ELSE 0 END) AS KolVisok,
       round(SUM(CASE WHEN r.Popis < r.KnigSost THEN (r.KnigSost - r.Popis) * r.Cena ELSE 0 END), 2) AS VrKusok,
       round(SUM(CASE WHEN r.Popis > r.KnigSost THEN (r.Popis - r.KnigSost) * r.Cena ELSE 0 END), 2) AS VrVisok
FROM RPopis r JOIN Popis p ON p.IDPopis = r.IDPopis
WHERE (@Sifra_OE IS NULL OR p.Sifra_Oe = @Sifra_OE) AND (@Datum IS NULL OR date(p.Datum) = date(@Datum))
  AND r.Popis <> r.KnigSost
GROUP BY r.Cena
ORDER BY r.Cena DESC;
