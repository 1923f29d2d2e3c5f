-- Stand-in for SQL Server: procedure sp_Pregled_GrKup (IzvMatic.PregGrKup, a-pr_gr_kup): the
-- groups of clients ticked in @Sif_GrKup (a list such as '01', '07'; all when NULL), with @Prikazi
-- K each of the group's clients, D each of its divisions (of those ticked in @Sifra_Div, a list
-- such as 1, 7 or '1', '7'), otherwise the groups alone.
SELECT g.Sif_GrKup, g.ImeGrKup, d.Sifra_Kup, d.ImeKup, d.Sifra_Div, d.ImeDiv
FROM GrKup g
LEFT JOIN (SELECT s.Sif_GrKup, s.Sifra_Kup, k.ImeKup, NULL AS Sifra_Div, NULL AS ImeDiv FROM SGrKup s
           LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup WHERE @Prikazi = 'K'
           UNION ALL
           SELECT v.Sif_GrKup, NULL, NULL, v.Sifra_Div, i.ImeDiv FROM GrKupDiv v
           LEFT JOIN Divizii i ON i.Sifra_Div = v.Sifra_Div
           WHERE @Prikazi = 'D' AND (@Sifra_Div IS NULL OR instr(', ' || replace(@Sifra_Div, '''', '') || ',', ', ' || v.Sifra_Div || ',') > 0)) d
  ON d.Sif_GrKup = g.Sif_GrKup
WHERE @Sif_GrKup IS NULL OR instr(@Sif_GrKup, '''' || g.Sif_GrKup || '''') > 0
ORDER BY g.Sif_GrKup, d.Sifra_Kup, d.Sifra_Div;
