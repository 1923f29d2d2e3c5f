-- Stand-in for SQL Server: procedure sp_Izv_Parc_Srab, the work done by parcel (cost centre) and
-- operation (a-izv-parc-srab "po parceli i operacii"): the realised work's rows (RabPoOperStavReal)
-- of @Datum_Od..@Datum_Do (every date when left out), of the unit, division, cost centre, machine
-- and operation when given; hours, quantity done and its value at the unit price.
SELECT s.Sifra_TrosM, t.ImeTrosM, s.Sifra_Div, v.ImeDiv, s.Sif_Oper, o.ImeOper,
       sum(s.RabCasovi) AS RabCasovi, sum(s.IzvrsenaKolicina) AS IzvrsenaKolicina,
       round(sum(COALESCE(s.IzvrsenaKolicina, 0) * COALESCE(s.EdCena, 0)), 2) AS Iznos
FROM RabPoOperStavReal s
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM
LEFT JOIN Divizii v ON v.Sifra_Div = s.Sifra_Div
LEFT JOIN Operac o ON o.Sif_Oper = s.Sif_Oper
WHERE (@Datum_Od IS NULL OR date(s.Datum_Realiz) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Realiz) <= date(@Datum_Do))
  AND (@Sifra_Oe IS NULL OR s.Sifra_OE = @Sifra_Oe) AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
  AND (@Sifra_TrosM IS NULL OR s.Sifra_TrosM = @Sifra_TrosM) AND (@Sifra_Mas IS NULL OR s.Sifra_Mas = @Sifra_Mas)
  AND (@Sif_Oper IS NULL OR s.Sif_Oper = @Sif_Oper)
GROUP BY s.Sifra_TrosM, s.Sifra_Div, s.Sif_Oper
ORDER BY s.Sifra_TrosM, s.Sifra_Div, s.Sif_Oper;
