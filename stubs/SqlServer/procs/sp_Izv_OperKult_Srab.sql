-- Stand-in for SQL Server: procedure sp_Izv_OperKult_Srab, the work done by operation and crop
-- (division) (a-izv-parc-srab "po operacii i kulturi"): the realised work's rows (RabPoOperStavReal)
-- with sp_Izv_Parc_Srab's filters; hours, quantity done and its value.
SELECT s.Sif_Oper, o.ImeOper, s.Sifra_Div, v.ImeDiv,
       sum(s.RabCasovi) AS RabCasovi, sum(s.IzvrsenaKolicina) AS IzvrsenaKolicina,
       round(sum(COALESCE(s.IzvrsenaKolicina, 0) * COALESCE(s.EdCena, 0)), 2) AS Iznos
FROM RabPoOperStavReal s
LEFT JOIN Divizii v ON v.Sifra_Div = s.Sifra_Div
LEFT JOIN Operac o ON o.Sif_Oper = s.Sif_Oper
WHERE (@Datum_Od IS NULL OR date(s.Datum_Realiz) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Realiz) <= date(@Datum_Do))
  AND (@Sifra_Oe IS NULL OR s.Sifra_OE = @Sifra_Oe) AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
  AND (@Sifra_TrosM IS NULL OR s.Sifra_TrosM = @Sifra_TrosM) AND (@Sifra_Mas IS NULL OR s.Sifra_Mas = @Sifra_Mas)
  AND (@Sif_Oper IS NULL OR s.Sif_Oper = @Sif_Oper)
GROUP BY s.Sif_Oper, s.Sifra_Div
ORDER BY s.Sif_Oper, s.Sifra_Div;
