-- Stand-in for SQL Server: procedure sp_VnesFaktZaKom @Sifra_OE, @Sifra_Dok, @Sifra_Kup, @Kor_Od,
-- @Kor_Do, @Datum_Dok, @Broj_Dok OUTPUT (a-vnes_fakt_za_kom, ObrVnesFaktZaKom): an invoice of the
-- unit's type to the client for what its card holders in the code range charged on their accounts
-- (KartProm F) up to the date: the next number of the type, the total in Toc200.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, Toc200)
SELECT CAST(@Sifra_OE AS INTEGER), CAST(@Sifra_Dok AS INTEGER),
    IFNULL((SELECT MAX(Broj_dok) FROM Dokr WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER)), 0) + 1,
    'I', '1', @Sifra_Kup, date(@Datum_Dok), 'Kartici ' || @Kor_Od || '-' || @Kor_Do,
    IFNULL((SELECT SUM(p.Dolzi) FROM KartProm p WHERE p.FraUpl = 'F' AND p.Sifra_Kup = @Sifra_Kup
        AND p.Sifra_Kor BETWEEN @Kor_Od AND @Kor_Do AND date(p.Datum_Ska) <= date(@Datum_Dok)), 0);
SELECT MAX(Broj_dok) AS Broj_Dok FROM Dokr WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER);
