-- Stand-in for SQL Server: procedure sp_DnevenIzvestaj_Maloprodazba @Sifra_OE, @Datum_Od,
-- @Datum_Do, @Sifra_Oper, @PrikaziSto, @TwistOrg, @TwistDok (IzvMater.DnIzvMaloprod, the retail
-- daily report a-dnizv_maloprod). The sales saved from the register (documents with a register
-- receipt, KPromet) in the unit, period and operator given: with @PrikaziSto 'D' one row a receipt,
-- with 'A' one row an article. A return (storno) counts negative. The amounts are those the register
-- stored: a receipt's total (Dokr.Toc200), an article's line values each rounded to the cent as the
-- register rounds them (half to even).
SELECT d.Sifra_oe, d.Sifra_dok, t.ImeDok, d.Broj_dok, d.Datum_dok, r.Broj_Ska, r.Sifra_Oper, o.Ime_Oper,
       NULL AS Sifra_Art, NULL AS ImeArt, NULL AS EdMera, SUM(s.Kolic) AS Kolic, d.Toc200 AS Iznos
FROM Dokr d
JOIN KPromet r ON r.Sifra_oe = d.Sifra_oe AND r.Grp_Kasa = d.Sifra_dok AND r.Departm = d.Broj_dok
JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
LEFT JOIN Operatori o ON o.Sifra_Oper = r.Sifra_Oper
WHERE @PrikaziSto = 'D' AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Oper IS NULL OR r.Sifra_Oper = @Sifra_Oper)
GROUP BY d.DokrID
UNION ALL
SELECT NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL,
       s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic),
       ROUND(SUM(CASE WHEN ABS(ABS(s.c - CAST(s.c AS INTEGER)) - 0.5) < 0.000001 THEN CAST(s.c AS INTEGER) + CAST(s.c AS INTEGER) % 2
                      ELSE ROUND(s.c) END) / 100.0, 2)
FROM Dokr d
JOIN KPromet r ON r.Sifra_oe = d.Sifra_oe AND r.Grp_Kasa = d.Sifra_dok AND r.Departm = d.Broj_dok
JOIN (SELECT DokrID, Sifra_Art, Kolic, Kolic * DokCena * (1 - COALESCE(Uces, 0) / 100.0) * 100 AS c FROM Stavr) s ON s.DokrID = d.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE @PrikaziSto = 'A' AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Oper IS NULL OR r.Sifra_Oper = @Sifra_Oper)
GROUP BY s.Sifra_Art
ORDER BY 1, 2, 4, 9;
