-- Stand-in for SQL Server: procedure sp_PreglOtkBeleska (a-otkbeleska): the collective purchase
-- notes of unit @Sifra_Oe and type @Sifra_Dok, of the suppliers @Sifra_KupOd..@Sifra_KupDo (a NULL
-- bound is open), in the period, of article @Sifra_art: quantity, average fat of the supplier's
-- measurements in the period, price, amount, flat-rate compensation (POsn %) and the sum to pay.
SELECT d.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto, d.Broj_dok, date(d.Datum_dok) AS Datum_Dok, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic,
    (SELECT ROUND(AVG(m.Vrednost), 2) FROM MerenjaZaArt m WHERE m.Sifra_Kup = d.Sifra_Kup AND m.Sifra_Art = s.Sifra_Art
        AND m.Datum >= date(@DatumOd) AND m.Datum <= date(@DatumDo)) AS Mast,
    s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos, ROUND(s.Kolic * s.Cena * s.POsn / 100, 2) AS Nadomestok,
    ROUND(s.Kolic * s.Cena * (1 + s.POsn / 100.0), 2) AS ZaIsplata
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
    LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND s.Sifra_Art = @Sifra_art
  AND (@Sifra_KupOd IS NULL OR d.Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR d.Sifra_Kup <= @Sifra_KupDo)
  AND date(d.Datum_dok) >= date(@DatumOd) AND date(d.Datum_dok) <= date(@DatumDo)
ORDER BY d.Sifra_Kup, d.Broj_dok;
