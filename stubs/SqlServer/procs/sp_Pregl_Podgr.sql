-- Stand-in for SQL Server: procedure sp_Pregl_Podgr @Tabela (IzvMatic.PodgrArt, a-pregpgr): the
-- stored subgroups of articles with their group and margins, by group and code. @Tabela is always
-- 'Podgrupi' (IzvMatic.PodgrArt sends no other), the table listed here.
SELECT p.Sifra_Podg, p.Ime_Podg, p.Sifra_Gr, g.Ime_Gr, p.Marza_Mal, p.Marza_Gol
FROM Podgrupi p LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr
ORDER BY p.Sifra_Gr, p.Sifra_Podg;
