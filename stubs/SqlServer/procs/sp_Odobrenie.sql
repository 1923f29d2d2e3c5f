-- Stand-in for SQL Server: procedure sp_Odobrenie, the printed credit or debit note (IzvMater.Odobrenie,
-- a-odob_zadol): the stored financial document (ANFINDOK) of the unit, type and number, with its
-- client, the type's title and its amount (debit plus credit, one of them is 0) and tax.
SELECT a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.BrojDok, a.Datum_Dok, a.Rok, a.Kto, a.Sifra_Kup,
       IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(m.Adresa, '') AS Adresa, IFNULL(m.SMesto, '') AS SMesto,
       IFNULL(m.Danocen, '') AS Danocen, IFNULL(t.NaslovDok, t.ImeDok) AS NaslovDok,
       a.Dolzi + a.Pobaruva AS Iznos, a.Danok1 AS Danok, a.Dolzi + a.Pobaruva - a.Danok1 AS Osnovica, a.Opis
FROM ANFINDOK a
LEFT JOIN Komint m ON m.Sifra_Kup = a.Sifra_Kup
LEFT JOIN TipDok t ON t.Sifra_dok = a.Sifra_Dok
WHERE a.Sifra_OE = @Sifra_OE AND a.Sifra_Dok = @Sifra_Dok AND a.Broj_Dok = @Broj_Dok
ORDER BY a.AnID;
