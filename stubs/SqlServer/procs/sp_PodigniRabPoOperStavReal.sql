-- Stand-in for SQL Server: procedure sp_PodigniRabPoOperStavReal, a realisation document's rows with
-- the names of cost centre, division, operation, sub-operation, worker and machines, and the cost
-- centre's capacity (a-rab-oper-real2).
SELECT s.Sifra_OE, s.Broj_Dok, s.RbrPozicReal, s.Sifra_TrosM, t.ImeTrosM, s.Sifra_Div, d.ImeDiv, s.Sif_Oper, o.ImeOper, s.Sif_PodOper,
    po.ImePodOper, s.Datum_Realiz, s.Sifra_Rab, r.ImeRab, s.Sifra_Mas, m.ImeMas, s.Sifra_Mas_Prikl, p.ImeMas AS ImeMasPrikl,
    s.RabCasovi, s.IzvrsenaKolicina, s.NormiranaKolicina, s.EdCena, s.Uslovi, t.Kapacitet
FROM RabPoOperStavReal s
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM LEFT JOIN Divizii d ON d.Sifra_Div = s.Sifra_Div
LEFT JOIN Operac o ON o.Sif_Oper = s.Sif_Oper LEFT JOIN PodOperac po ON po.Sif_Oper = CAST(s.Sif_Oper AS INT) AND po.Sif_PodOper = s.Sif_PodOper
LEFT JOIN Rabotnik r ON r.Sifra_Rab = s.Sifra_Rab LEFT JOIN Masini m ON m.Sifra_Mas = s.Sifra_Mas LEFT JOIN Masini p ON p.Sifra_Mas = s.Sifra_Mas_Prikl
WHERE s.Sifra_OE = @Sifra_OE AND s.Broj_Dok = @Broj_Dok ORDER BY s.RbrPozicReal;
