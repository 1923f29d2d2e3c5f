-- Stand-in for SQL Server: procedure sp_PresmOtkup (a-pec_presm_otkup): the calculation of one
-- collective purchase note @Sifra_OE/@Sifra_Dok/@Broj_Dok: the intake receipts it was made of
-- (Dokr.DokrZbId), but not those of type @KSifra_Dok, one row an item with the fat measured that
-- day, the amount, the flat-rate compensation (POsn %) and the sum to pay.
SELECT z.Sifra_Kup, k.ImeKup, z.Broj_dok AS Broj_Zb, o.Sifra_dok, o.Broj_dok, date(o.Datum_dok) AS Datum_Dok, s.Sifra_Art, a.ImeArt, s.Kolic,
    (SELECT m.Vrednost FROM MerenjaZaArt m WHERE m.Sifra_Kup = o.Sifra_Kup AND m.Sifra_Art = s.Sifra_Art AND m.Datum = date(o.Datum_dok)) AS Mast,
    s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos, ROUND(s.Kolic * s.Cena * s.POsn / 100, 2) AS Nadomestok,
    ROUND(s.Kolic * s.Cena * (1 + s.POsn / 100.0), 2) AS ZaIsplata
FROM Dokr z JOIN Dokr o ON o.DokrZbId = z.DokrID JOIN Stavr s ON s.DokrID = o.DokrID
    LEFT JOIN Komint k ON k.Sifra_Kup = z.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE z.Sifra_oe = @Sifra_OE AND z.Sifra_dok = @Sifra_Dok AND z.Broj_dok = @Broj_Dok
  AND (@KSifra_Dok IS NULL OR o.Sifra_dok <> @KSifra_Dok)
ORDER BY o.Datum_dok, o.Broj_dok;
