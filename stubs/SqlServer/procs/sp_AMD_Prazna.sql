-- Stand-in for SQL Server: procedure sp_AMD_Prazna, the empty main part of the detailed analytics of
-- material documents when only its subreports are wanted (a-det_preg_matdok "Samosubrep",
-- IzvMater.DetalenMatDok; it takes no parameters): sp_Anal_MatDok's columns (view AnalStavr) with no
-- document in them, so the report shows only the subreports (by tax rate, by account) that follow.
SELECT Sifra_OE, ImeOrg, Sifra_Dok, ImeDok, Broj_Dok, Datum_Dok, VlIzl, Sifra_Nal, Broj_Nal, Sifra_Kup, ImeKup, SMesto,
       Spremil, Datum_Vnes, Kolic, Iznos, Rabat, Danok, Iznos + Danok AS IznosSoDanok
FROM AnalStavr
WHERE 0 = 1;
