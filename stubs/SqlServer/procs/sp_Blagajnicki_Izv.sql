-- Stand-in for SQL Server: procedure sp_Blagajnicki_Izv (IzvFin.BlagIzv, a-blag_izv): the cash or
-- bank statement: the entries of statement @Br_Nal_Prik of journal type @Sifra_Nal (of date
-- @Datum_Nal when no number is given), by unit and account, in order of number (@Podred I: of
-- entry); the outputs @Preth_Sost, the balance before it, @Broj_Nalog, its number, and @DaliDev.
SELECT k.Broj_Nal AS broj_nal, k.P_I AS p_i, k.Broj_Dok AS broj_dok, k.Dod_Datum AS dod_datum, k.Kto_Anal AS kto_anal,
       k.Sifra_Kup AS sifra_kup, COALESCE(m.ImeKup, '') AS imekup, k.Lice AS lice, k.Opis AS opis, k.Opis2 AS opis2,
       k.Dolzi AS primeno, k.Pobaruva AS isplateno,
       (SELECT COALESCE(SUM(p.Dolzi) - SUM(p.Pobaruva), 0) FROM KasStav p WHERE p.Sifra_Nal = k.Sifra_Nal AND p.Broj_Nal < k.Broj_Nal) AS Preth_Sost,
       k.Broj_Nal AS Broj_Nalog, CASE WHEN COALESCE(k.KojaVal, '') <> '' THEN 'D' ELSE 'N' END AS DaliDev
FROM KasStav k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
WHERE k.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)
  AND ((@Br_Nal_Prik IS NOT NULL AND k.Broj_Nal = CAST(@Br_Nal_Prik AS INTEGER))
       OR (@Br_Nal_Prik IS NULL AND k.Broj_Nal = (SELECT n.Broj_Nal FROM Nalozi n WHERE n.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND date(n.Datum_Nal) = date(@Datum_Nal) LIMIT 1)))
  AND (@Sifra_OE IS NULL OR k.Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto_Anal IS NULL OR k.Kto_Anal = @Kto_Anal)
ORDER BY CASE WHEN @Podred = 'I' THEN k.KStaID END, k.P_I DESC, k.Broj_Dok;
