-- Stand-in for SQL Server: procedure sp_PodigniKartProm_ZaUpl: the payments of a number, with their
-- holder's name (a-kartupl: typing a stored payment's number finds its holder and date;
-- PickListKartProm).
SELECT p.Datum_Ska, p.Sifra_Kor, k.ImeKor, p.Pobaruva
FROM KartProm p LEFT JOIN KartKor k ON k.Sifra_Kor = p.Sifra_Kor
WHERE p.Sifra_Mark = @Sifra_Mark AND p.Sifra_Oe = @Sifra_Oe AND p.Sifra_Nac = @Sifra_Nac AND p.FraUpl = @FraUpl
    AND p.Broj_Ska = @Broj_Ska
ORDER BY p.Datum_Ska, p.Sifra_Kor;
