-- Stand-in for SQL Server: procedure sp_Narac_Komint_Datum (a-naracka_scan, PodgNarackaScanPal's tab of the
-- client and date -> IzvKomerc.PodgNaracPecati, the orders printed together): the orders (Naracki) of
-- client @Sifra_Kup of the day @Datum_Nar (all days without it) with their items (StaNaracki): unit, type
-- and number, date, expected date, the article with its name and unit, quantity, price, discount and
-- value (less the discount), in order of the orders and their items.
SELECT n.Sifra_oe, n.Sifra_nar, n.Broj_nar, date(n.Datum_nar) AS Datum_nar, date(n.Dat_Ocek) AS Dat_Ocek,
       n.Sifra_Kup, COALESCE(k.ImeKup, '') AS ImeKup, COALESCE(k.Adresa, '') AS Adresa, COALESCE(k.SMesto, '') AS SMesto,
       s.RBr, s.Sifra_Art, COALESCE(a.ImeArt, s.ImeMat, '') AS ImeArt, COALESCE(s.EdMera, a.EdMera, '') AS EdMera,
       s.Kolic, s.DokCena AS Cena, COALESCE(s.Uces, 0) AS Uces,
       ROUND(s.Kolic * s.DokCena * (1 - COALESCE(s.Uces, 0) / 100.0), 2) AS Iznos
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_Kup = rtrim(@Sifra_Kup)
  AND (@Datum_Nar IS NULL OR date(n.Datum_nar) = date(@Datum_Nar))
ORDER BY n.Sifra_oe, n.Sifra_nar, n.Broj_nar, s.RBr;
