-- Stand-in for SQL Server: procedure sp_SM_Daj_Dob_I_PresmGrupa, the article's supplier (the client
-- of its latest receipt) and its group for calculation (KatArt.broj_presmgrupa) with that
-- supplier's name for the group (a-sm-cenartnab, BazaTenokSMCenArtNab.DajDob_I_PresmGrupa).
SELECT d.Sifra_Kup, k.ImeKup, CAST(a.broj_presmgrupa AS INT) AS Broj_PresmGrupa, g.Ime_PresmGrupa
FROM KatArt a
LEFT JOIN (SELECT Sifra_Kup FROM Stavr WHERE Sifra_Art = @Sifra_Art AND VlIzl = 'V' ORDER BY Datum_Dok DESC LIMIT 1) d ON 1 = 1
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN PresmGrupa g ON g.Sifra_Kup = d.Sifra_Kup AND g.Broj_PresmGrupa = a.broj_presmgrupa
WHERE a.Sifra_Art = @Sifra_Art;
