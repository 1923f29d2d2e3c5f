-- Stand-in for SQL Server: procedure sp_PreglNaplata (IzvFin.PreglNaplata, a-pregl_napl): the
-- buyers' payments (ANFINDOK, Sifra_Za 1, Pobaruva) dated @Datum_Od .. @Datum_Do, of buyer
-- @Sifra_Kup if given, each with the invoices it closed (Zatv): the invoice, its date, the amount
-- closed and the days from the invoice to the payment.
SELECT u.Sifra_Kup AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup, date(u.Datum_Dok) AS Datum_Upl, u.Sifra_Dok AS Sifra_Dok,
       u.Broj_Dok AS Broj_Dok, u.Pobaruva AS Uplata, COALESCE(f.BrojDok, '') AS Faktura, date(f.Datum_Dok) AS Datum_Fakt,
       COALESCE(z.Iznos, 0) AS Zatvoreno, julianday(date(u.Datum_Dok)) - julianday(date(f.Datum_Dok)) AS Denovi
FROM ANFINDOK u
LEFT JOIN Komint m ON m.Sifra_Kup = u.Sifra_Kup
LEFT JOIN Zatv z ON u.AnID IN (z.AnId1, z.AnId2)
LEFT JOIN ANFINDOK f ON f.AnID IN (z.AnId1, z.AnId2) AND f.AnID <> u.AnID
WHERE u.Sifra_Za = '1' AND u.Pobaruva <> 0
  AND (@Datum_Od IS NULL OR date(u.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(u.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR u.Sifra_Kup = @Sifra_Kup)
ORDER BY u.Sifra_Kup, u.Datum_Dok, u.AnID;
