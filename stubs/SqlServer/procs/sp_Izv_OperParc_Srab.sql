-- Stand-in for SQL Server: procedure sp_Izv_OperParc_Srab, operations and the parcels they have not
-- yet covered (a-izv-parc-srab "po operacii i neobr. parceli"): for each operation of the realised
-- work (RabPoOperStavReal, sp_Izv_Parc_Srab's filters) every cost centre of the unit with its
-- capacity, the quantity the operation did on it and what is left.
WITH r AS (
    SELECT s.* FROM RabPoOperStavReal s
    WHERE (@Datum_Od IS NULL OR date(s.Datum_Realiz) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Realiz) <= date(@Datum_Do))
      AND (@Sifra_Oe IS NULL OR s.Sifra_OE = @Sifra_Oe) AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
      AND (@Sifra_Mas IS NULL OR s.Sifra_Mas = @Sifra_Mas) AND (@Sif_Oper IS NULL OR s.Sif_Oper = @Sif_Oper)
)
SELECT op.Sif_Oper, o.ImeOper, t.Sifra_TrosM, t.ImeTrosM, t.Kapacitet,
       COALESCE((SELECT sum(r.IzvrsenaKolicina) FROM r WHERE r.Sif_Oper = op.Sif_Oper AND r.Sifra_TrosM = t.Sifra_TrosM), 0) AS Obraboteno,
       t.Kapacitet - COALESCE((SELECT sum(r.IzvrsenaKolicina) FROM r WHERE r.Sif_Oper = op.Sif_Oper AND r.Sifra_TrosM = t.Sifra_TrosM), 0) AS Neobraboteno
FROM (SELECT DISTINCT Sif_Oper FROM r) op
JOIN TrosokMesto t ON (@Sifra_Oe IS NULL OR t.Sifra_OE = @Sifra_Oe) AND (@Sifra_TrosM IS NULL OR t.Sifra_TrosM = @Sifra_TrosM)
LEFT JOIN Operac o ON o.Sif_Oper = op.Sif_Oper
ORDER BY op.Sif_Oper, t.Sifra_TrosM;
