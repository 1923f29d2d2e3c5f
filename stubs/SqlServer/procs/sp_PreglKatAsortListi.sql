-- Stand-in for SQL Server: procedure sp_PreglKatAsortListi (a-katlisti, a-katasortlista: the Pregled button
-- of the assortment lists, MaskOpst -> IzvMatic.PreglKatAsortListi): every assortment list (KatAsortListi)
-- with its rows in order, each code with its name as @KatAsortPoSto says (first letter: G the first
-- code a group, D a buyer; second: A the second code an article, G a group).
SELECT l.Broj_ALista, l.Reden_broj, l.Sifra1,
       CASE substr(COALESCE(@KatAsortPoSto, 'GA'), 1, 1) WHEN 'G' THEN (SELECT Ime_Gr FROM Grupi WHERE Sifra_Gr = l.Sifra1)
            WHEN 'D' THEN (SELECT ImeKup FROM Komint WHERE Sifra_Kup = l.Sifra1) END AS Ime1,
       l.Sifra2,
       CASE substr(COALESCE(@KatAsortPoSto, 'GA'), 2, 1) WHEN 'A' THEN (SELECT ImeArt FROM KatArt WHERE Sifra_Art = l.Sifra2)
            WHEN 'G' THEN (SELECT Ime_Gr FROM Grupi WHERE Sifra_Gr = l.Sifra2) END AS Ime2
FROM KatAsortListi l
ORDER BY l.Broj_ALista, l.Reden_broj;
