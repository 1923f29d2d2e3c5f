-- Stand-in for SQL Server: procedure sp_RealProekt (a-real-proekt, IzvCD.RealProekt): the realization of
-- the projects (Proekt): each document that belongs to one (Dokr.Broj_Proekt), what came in (Vlez, the
-- incoming documents' value) and what went out (Izlez); filters @Broj_Proekt and the document dates
-- @Datum_Od, @Datum_Do.
SELECT d.Broj_Proekt, p.ImeProekt, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok,
       d.Datum_dok AS Datum_Dok, d.Sifra_Kup, k.ImeKup, d.VlIzl,
       CASE WHEN d.VlIzl = 'V' THEN d.Toc200 ELSE 0 END AS Vlez,
       CASE WHEN d.VlIzl = 'I' THEN d.Toc200 ELSE 0 END AS Izlez
FROM Dokr d
JOIN Proekt p ON p.Broj_Proekt = d.Broj_Proekt
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Broj_Proekt IS NULL OR d.Broj_Proekt = rtrim(@Broj_Proekt))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
ORDER BY d.Broj_Proekt, d.Datum_dok, d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
