-- Stand-in for SQL Server: procedure sp_Kart_Korisnici (IzvFinForm.KartKor, a-kart_kor: a loyalty
-- card's statement): the register's documents with card @Sifra_Kor (of the units and buyer given)
-- dated @Datum_Od .. @Datum_Do, each with its value (Dolzi) and what was paid at the register on it
-- (Pobaruva: KPlkProm through the receipt KPromet, Grp_Kasa the document type, Departm its number);
-- the same before @Datum_Od sets @Preth_Dolzi and @Preth_Pobar, the card's limit @Limit.
CREATE TEMP TABLE IF NOT EXISTS KartKorStavki (Sifra_OE INT, Sifra_Kor TEXT, Sifra_Dok INT, Broj_Dok INT, Datum_Dok TEXT, Dolzi REAL, Pobaruva REAL);
DELETE FROM KartKorStavki;
INSERT INTO KartKorStavki
SELECT d.Sifra_oe, d.Sifra_Kor, d.Sifra_dok, d.Broj_dok, date(d.Datum_dok),
       COALESCE((SELECT SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)) FROM Stavr s WHERE s.DokrID = d.DokrID), 0),
       COALESCE((SELECT SUM(p.Iznos) FROM KPromet r JOIN KPlkProm p ON p.Sifra_oe = r.Sifra_oe AND p.Grp_Kasa = r.Grp_Kasa AND p.BrKasa = r.BrKasa AND p.Broj_Ska = r.Broj_Ska
                 WHERE r.Sifra_oe = d.Sifra_oe AND r.Grp_Kasa = d.Sifra_dok AND r.Departm = CAST(d.Broj_dok AS TEXT)), 0)
FROM Dokr d
LEFT JOIN KartKor k ON k.Sifra_Kor = d.Sifra_Kor AND k.Sifra_OE = d.Sifra_oe
WHERE COALESCE(d.Sifra_Kor, '') <> '' AND (@Sifra_Kor IS NULL OR d.Sifra_Kor = @Sifra_Kor)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE) AND (@Sifra_Oe_Prod IS NULL OR d.Sifra_oe = @Sifra_Oe_Prod)
  AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup) AND (@Aktiven IS NULL OR k.Aktiven = @Aktiven)
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do));
SELECT s.Sifra_OE, s.Sifra_Kor, COALESCE(k.ImeKor, '') AS ImeKor, s.Sifra_Dok, s.Broj_Dok, s.Datum_Dok,
       ROUND(s.Dolzi, 2) AS Dolzi, ROUND(s.Pobaruva, 2) AS Pobaruva
FROM KartKorStavki s
LEFT JOIN KartKor k ON k.Sifra_Kor = s.Sifra_Kor AND k.Sifra_OE = s.Sifra_OE
WHERE @Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)
ORDER BY s.Sifra_Kor, s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok;
SELECT ROUND(COALESCE((SELECT SUM(Dolzi) FROM KartKorStavki WHERE Datum_Dok < date(@Datum_Od)), 0), 2) AS Preth_Dolzi,
       ROUND(COALESCE((SELECT SUM(Pobaruva) FROM KartKorStavki WHERE Datum_Dok < date(@Datum_Od)), 0), 2) AS Preth_Pobar,
       COALESCE((SELECT MAX(Nov_Limit) FROM KartKor WHERE @Sifra_Kor IS NULL OR Sifra_Kor = @Sifra_Kor), 0) AS [Limit];
