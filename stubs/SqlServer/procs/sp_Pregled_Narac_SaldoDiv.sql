-- Stand-in for SQL Server: procedure sp_Pregled_Narac_SaldoDiv (IzvMater.AnalNaracki.vb AnalNaracki;
-- a-anal_naracki with Konfig AN_LimitPoDiv D, "Limit po div" ticked, output Ekran): the stored orders
-- (Naracki, StaNaracki) split by the division of their articles (KatArt.sifra_div), each with its
-- value with tax, the client's limit in that division (KomLimitDiv), the client's balance there (the
-- financial documents ANFINDOK of that division: debit less credit), balance plus order, and whether
-- that passes the limit. @KoiNarLimit D: only clients with a limit in the division; N: only the ones
-- over it. Filters as sp_Pregled_Narac: order type, unit (@Sifra_OE or the list @KoiOE), number,
-- order, entry and delivery dates, client, object, the type's direction (@VlIzl), agent or agents'
-- group @GrPat (SGrPat), @Realiz. Named only: @NarIdTrail (IzvSMR's linked-documents title; its
-- callers never tick "Limit po div", so it never reaches this procedure).
WITH Nar AS (
    SELECT n.NarID, n.Sifra_oe, n.Sifra_nar, n.Broj_nar, n.Datum_nar, n.Sifra_Kup, a.sifra_div AS Sifra_Div,
           ROUND(SUM(IFNULL(s.Kolic, 0) * IFNULL(s.DokCena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
                 * (CASE WHEN s.DanDokCena = 'D' THEN 1 ELSE 1 + IFNULL(s.POsn, 0) / 100.0 END)), 2) AS Iznos
    FROM Naracki n
    JOIN StaNaracki s ON s.NarID = n.NarID
    LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
    LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
    WHERE (@Sifra_Nar IS NULL OR ',' || @Sifra_Nar || ',' LIKE '%,' || n.Sifra_nar || ',%')
      AND (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || n.Sifra_oe || ',%')
      AND (@Broj_Nar_Od IS NULL OR n.Broj_nar >= @Broj_Nar_Od) AND (@Broj_Nar_Do IS NULL OR n.Broj_nar <= @Broj_Nar_Do)
      AND (@Datum_Nar_Od IS NULL OR n.Datum_nar >= date(@Datum_Nar_Od)) AND (@Datum_Nar_Do IS NULL OR n.Datum_nar < date(@Datum_Nar_Do, '+1 day'))
      AND (@Datum_Vnes_Od IS NULL OR n.Datum_Vnes >= @Datum_Vnes_Od) AND (@Datum_Vnes_Do IS NULL OR n.Datum_Vnes <= @Datum_Vnes_Do)
      AND (@Datum_Ispor_Od IS NULL OR n.Dat_Isporaka >= date(@Datum_Ispor_Od)) AND (@Datum_Ispor_Do IS NULL OR n.Dat_Isporaka < date(@Datum_Ispor_Do, '+1 day'))
      AND (@Sifra_Kup IS NULL OR n.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR n.Sifra_Obj = @Sifra_Obj)
      AND (@VlIzl IS NULL OR t.VlIzl = @VlIzl) AND (@Sifra_Pat IS NULL OR n.Sifra_Pat = @Sifra_Pat)
      AND (@GrPat IS NULL OR CAST(n.Sifra_Pat AS INT) IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat WHERE Sif_GrPat = @GrPat))
      AND (@Realiz IS NULL OR @Realiz = 'S' OR IFNULL(n.Realiziran, 'N') = @Realiz)
    GROUP BY n.NarID, a.sifra_div),
Saldo AS (
    SELECT f.Sifra_Kup, CAST(f.Sifra_Div AS INT) AS Sifra_Div, SUM(IFNULL(f.Dolzi, 0) - IFNULL(f.Pobaruva, 0)) AS Saldo
    FROM ANFINDOK f WHERE f.Sifra_Div IS NOT NULL AND f.Sifra_Div <> '' GROUP BY f.Sifra_Kup, CAST(f.Sifra_Div AS INT)),
Red AS (
    SELECT r.Sifra_oe AS Sifra_OE, r.Sifra_nar AS Sifra_Nar, r.Broj_nar AS Broj_Nar, r.Datum_nar AS Datum_Nar,
           r.Sifra_Kup, k.ImeKup, r.Sifra_Div, d.ImeDiv, r.Iznos, l.Iznos AS Limit_Div,
           IFNULL(sd.Saldo, 0) AS Saldo_Div, IFNULL(sd.Saldo, 0) + r.Iznos AS Vkupno,
           CASE WHEN l.Iznos IS NOT NULL AND IFNULL(sd.Saldo, 0) + r.Iznos > l.Iznos THEN 'D' ELSE 'N' END AS Nadminat
    FROM Nar r
    LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
    LEFT JOIN Divizii d ON d.Sifra_Div = r.Sifra_Div
    LEFT JOIN KomLimitDiv l ON l.Sifra_Kup = r.Sifra_Kup AND l.Sifra_Div = r.Sifra_Div
    LEFT JOIN Saldo sd ON sd.Sifra_Kup = r.Sifra_Kup AND sd.Sifra_Div = r.Sifra_Div)
SELECT * FROM Red
WHERE (@KoiNarLimit IS NULL OR (@KoiNarLimit = 'D' AND Limit_Div IS NOT NULL) OR (@KoiNarLimit = 'N' AND Nadminat = 'D'))
ORDER BY Datum_Nar, Sifra_Nar, Broj_Nar, Sifra_Div;
