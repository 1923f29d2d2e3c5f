-- Stand-in for SQL Server: procedure sp_Pregl_AnFinDok (IzvFin.KasaPrimi with PoAnFinDok: a-findok's
-- print of a document whose type prints a cash receipt at once, TipDok.Odma_KP, MaskFinDok /
-- MaskFinOdobr): the financial document @Sifra_Dok / @Broj_Dok of unit @Sifra_Oe (ANFINDOK) in the
-- columns of a cash book entry as sp_Pregl_Kasov gives them to the receipt (crKasaPrimi): receipt
-- (P) or payout (I) as the caller reckons it from the document's side (@P_I), the document's date,
-- account and contra account, client with name and place, amounts in denars and in the currency
-- with the currency's name (empty for denars), description.
SELECT d.AnID AS KStaID, d.Sifra_Nal, @P_I AS P_I, d.Broj_Dok, '' AS TipBlag, d.Broj_Nal, d.Datum_Dok AS Dod_Datum,
       d.Kto AS Kto_Anal, IFNULL(d.Kto_Kontra, '') AS Kto_Osnovica, d.Sifra_Kup, d.Dolzi, d.Pobaruva, d.Dev_Dolzi,
       d.Dev_Pobaruva AS Dev_Pobar, d.Kurs, IFNULL(d.KojaVal, '') AS KojaVal, IFNULL(d.Opis, '') AS Opis, IFNULL(d.BrojDok, '') AS Opis2,
       '' AS Lice, IFNULL(m.SMesto, '') AS SMesto, d.Sifra_OE, d.Sifra_Div, d.Sifra_Pat, d.Danok1, d.Danok2,
       IFNULL(m.ImeKup, '') AS ImeKup,
       CASE WHEN IFNULL(d.KojaVal, '') = '' THEN '' ELSE IFNULL(v.ImeVal, d.KojaVal) END AS ImeVal,
       d.Dolzi + d.Pobaruva AS Iznos
FROM ANFINDOK d LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
LEFT JOIN KrsLista v ON CAST(v.SImeVal AS TEXT) = d.KojaVal OR v.ImeVal = d.KojaVal
WHERE d.Sifra_Dok = @Sifra_Dok AND d.Sifra_OE = @Sifra_Oe AND d.Broj_Dok = @Broj_Dok
ORDER BY d.AnID;
