-- Stand-in for SQL Server: procedure sp_Izv_Rab_Srab, the work done by day and worker
-- (a-izv-rab-srab): the realised work's rows (RabPoOperStavReal, sp_Izv_Parc_Srab's filters) with the
-- worker, operation, parcel, crop and machine; hours, quantity done and its value.
SELECT s.Datum_Realiz, s.Sifra_Rab, r.ImeRab, s.Sif_Oper, o.ImeOper, s.Sifra_TrosM, t.ImeTrosM, s.Sifra_Div, v.ImeDiv,
       s.Sifra_Mas, m.ImeMas, sum(s.RabCasovi) AS RabCasovi, sum(s.IzvrsenaKolicina) AS IzvrsenaKolicina,
       round(sum(COALESCE(s.IzvrsenaKolicina, 0) * COALESCE(s.EdCena, 0)), 2) AS Iznos
FROM RabPoOperStavReal s
LEFT JOIN Rabotnik r ON r.Sifra_Rab = s.Sifra_Rab
LEFT JOIN Operac o ON o.Sif_Oper = s.Sif_Oper
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM
LEFT JOIN Divizii v ON v.Sifra_Div = s.Sifra_Div
LEFT JOIN Masini m ON m.Sifra_Mas = s.Sifra_Mas
WHERE (@Datum_Od IS NULL OR date(s.Datum_Realiz) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Realiz) <= date(@Datum_Do))
  AND (@Sifra_Oe IS NULL OR s.Sifra_OE = @Sifra_Oe) AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
  AND (@Sifra_TrosM IS NULL OR s.Sifra_TrosM = @Sifra_TrosM) AND (@Sifra_Mas IS NULL OR s.Sifra_Mas = @Sifra_Mas)
  AND (@Sif_Oper IS NULL OR s.Sif_Oper = @Sif_Oper)
GROUP BY date(s.Datum_Realiz), s.Sifra_Rab, s.Sif_Oper, s.Sifra_TrosM, s.Sifra_Div, s.Sifra_Mas
ORDER BY date(s.Datum_Realiz), s.Sifra_Rab;
