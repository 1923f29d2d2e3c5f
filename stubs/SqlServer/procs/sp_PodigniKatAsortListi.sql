-- Stand-in for SQL Server: procedure sp_PodigniKatAsortListi @Broj_ALista, @KatAsortPoSto
-- (BazaKatAsortListi, a-katlisti): the list's stored rows in order, each code with its name: the
-- first code a group (G) or buyer (D), the second an article (A) or group (G); no rows, a new list.
SELECT l.Broj_ALista, l.Sifra1,
       CASE substr(@KatAsortPoSto, 1, 1) WHEN 'G' THEN (SELECT Ime_Gr FROM Grupi WHERE Sifra_Gr = l.Sifra1)
            WHEN 'D' THEN (SELECT ImeKup FROM Komint WHERE Sifra_Kup = l.Sifra1) END AS Ime1,
       l.Sifra2,
       CASE substr(@KatAsortPoSto, 2, 1) WHEN 'A' THEN (SELECT ImeArt FROM KatArt WHERE Sifra_Art = l.Sifra2)
            WHEN 'G' THEN (SELECT Ime_Gr FROM Grupi WHERE Sifra_Gr = l.Sifra2) END AS Ime2,
       l.Reden_broj
FROM KatAsortListi l WHERE l.Broj_ALista = @Broj_ALista ORDER BY l.Reden_broj;
