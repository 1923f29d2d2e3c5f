-- Stand-in for SQL Server: procedure sp_RabNalozi_Kalo (a-kalo_razl): the loss in the making per
-- work order of unit @Sifra_OE opened in the period and product (article @Sifra_Art; NULL: any):
-- what the order planned (StaRabNal), what its receipts took in (DokRabNal 'P'), the difference and
-- its share of the plan.
SELECT x.*, x.Planirano - x.Proizvedeno AS Kalo,
    CASE WHEN x.Planirano = 0 THEN 0 ELSE ROUND((x.Planirano - x.Proizvedeno) * 100.0 / x.Planirano, 2) END AS ProcKalo
FROM (SELECT r.Sifra_oeRab, r.Broj_RabN, date(r.Datum_Otv) AS Datum_Otv, r.Opis, s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Planirano,
        COALESCE((SELECT SUM(t.Kolic) FROM DokRabNal l JOIN Stavr t ON t.DokrID = l.DokrID
            WHERE l.RabNalID = r.RabNalID AND l.Tip_RabStav = 'P' AND t.Sifra_Art = s.Sifra_Art), 0) AS Proizvedeno
    FROM RabNal r JOIN StaRabNal s ON s.RabNalID = r.RabNalID LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
    WHERE (@Sifra_OE IS NULL OR r.Sifra_oeRab = @Sifra_OE) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
      AND (@Datum_Od IS NULL OR date(r.Datum_Otv) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(r.Datum_Otv) <= date(@Datum_Do))
    GROUP BY r.RabNalID, s.Sifra_Art) x
ORDER BY x.Sifra_oeRab, x.Broj_RabN, x.Sifra_Art;
