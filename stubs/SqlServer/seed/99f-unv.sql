-- Stand-in for SQL Server, the helper procedures of the processing, transfer and printing screens
-- (issue 40, second half; UnvOpcTests): unit 91 and its rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (91, 'Edinica 91', 'G', 'M', 'N', 'N', 'Skopje');

-- a-kartanal / a-kartsint: accounts 9110 and 9111 (synthetic 911) posted in unit 91, 9112 not.
INSERT INTO Sint (Kto_Sint, ImeSint) VALUES ('911', 'Smetki 91');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('9110', 'Blagajna 91', '911'), ('9111', 'Ziro 91', '911'), ('9112', 'Rezerva 91', '911');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, Opis) VALUES
    (10, 91, '2024-03-05', '2024-03-05', 91, '9110', 100, 0, 'Uplata 91'),
    (10, 91, '2024-03-05', '2024-03-05', 91, '9111', 0, 100, 'Isplata 91');
