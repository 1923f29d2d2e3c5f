-- Stand-in for SQL Server: procedure sp_DokZaNalozi (a-virman, the documents' tab of PodgVirman: the list
-- filled once the unit, the document type and a number bound are typed, and the payment orders printed
-- for them): the documents (Dokr) of @Sifra_OE and @Sifra_dok numbered @Broj_Dok_Od..@Broj_Dok_Do (a NULL
-- bound left open) dated @Datum_Od..@Datum_Do, of clients of level @Sifra_Nivo when given, with the
-- client's name and giro account: @BankaOd 'B' the client's first account of its bank list (KBanki, the
-- bank's name from Banki), otherwise (and where it has none) the account on its card (Komint.Ziro, Banka).
-- Iznos is the document's value (Toc200), Rok its days to pay, BrojDok its external number.
SELECT d.Sifra_Kup, k.ImeKup, d.Toc200 AS Iznos,
       CASE WHEN @BankaOd = 'B' AND b.ZiroSka IS NOT NULL THEN b.ZiroSka ELSE k.Ziro END AS Ziro,
       CASE WHEN @BankaOd = 'B' AND b.ZiroSka IS NOT NULL THEN bn.ImeBanka ELSE k.Banka END AS Banka,
       IFNULL(d.Rok, 0) AS Rok, d.Datum_dok AS Datum_Dok, d.Identif_Br AS BrojDok, d.Broj_dok AS Broj_Dok
FROM Dokr d
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN KBanki b ON b.Sifra_Kup = d.Sifra_Kup
     AND b.RbrBan = (SELECT MIN(b2.RbrBan) FROM KBanki b2 WHERE b2.Sifra_Kup = d.Sifra_Kup)
LEFT JOIN Banki bn ON bn.Sifra_Ban = b.Sifra_Ban
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_dok
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od)
  AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
  AND date(d.Datum_dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
  AND d.Sifra_Kup IS NOT NULL
ORDER BY d.Broj_dok;
