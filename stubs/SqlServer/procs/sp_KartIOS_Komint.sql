-- Stand-in for SQL Server: procedure sp_KartIOS_Komint, the client's open items from the stored
-- material documents up to @Datum_Dok_Do: on the customer side (@Sifra_Za '1') the documents of
-- types for customers owe us (dolzi), on the supplier side ('2') we owe (pobaruva); what earlier
-- compensations closed of each document is paid (plateno_dolzi, plateno_pobar). @Sifra_OE keeps
-- one unit.
SELECT d.Sifra_oe AS sifra_oe, d.Sifra_dok AS sifra_dok, d.Broj_dok AS broj_dok,
       IFNULL(NULLIF(d.Identif_Br, ''), d.Broj_dok) AS brojdok, d.Datum_dok AS datum_dok,
       date(d.Datum_dok, '+' || IFNULL(d.Rok, 0) || ' days') AS datum_dosp, d.Sifra_Kup AS sifra_kup,
       CASE WHEN @Sifra_Za = '1' THEN d.Toc200 ELSE 0 END AS dolzi,
       CASE WHEN @Sifra_Za = '1' THEN 0 ELSE d.Toc200 END AS pobaruva,
       CASE WHEN @Sifra_Za = '1' THEN IFNULL((SELECT SUM(k.Dolzi) FROM KompStav k WHERE k.Sifra_oe = d.Sifra_oe AND k.Sifra_dok = d.Sifra_dok AND k.Broj_dok = d.Broj_dok), 0) ELSE 0 END AS plateno_dolzi,
       CASE WHEN @Sifra_Za = '1' THEN 0 ELSE IFNULL((SELECT SUM(k.Pobaruva) FROM KompStav k WHERE k.Sifra_oe = d.Sifra_oe AND k.Sifra_dok = d.Sifra_dok AND k.Broj_dok = d.Broj_dok), 0) END AS plateno_pobar
FROM Dokr d
WHERE d.Sifra_Kup = @Sifra_Kup AND d.Sifra_Za = @Sifra_Za
  AND (@Datum_Dok_Od IS NULL OR d.Datum_dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR d.Datum_dok <= @Datum_Dok_Do)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
ORDER BY d.Datum_dok, d.DokrID;
