-- Stand-in for SQL Server: procedure sp_DajKolicRabPoOperStav @Delov_God, @Sifra_Div, @Sifra_TrosM,
-- @Sif_Oper: the quantity of work already realised in that year on the parcel (cost centre), crop
-- (division) and operation, over all realisation documents (a-rab-oper-real2, lblSrabKolic).
SELECT COALESCE(SUM(s.IzvrsenaKolicina), 0) AS Kolicina
FROM RabPoOperStavReal s JOIN RabPoOperReal h ON h.Sifra_OE = s.Sifra_OE AND h.Broj_Dok = s.Broj_Dok
WHERE CAST(h.Delov_God AS INT) = @Delov_God AND s.Sifra_Div = @Sifra_Div AND s.Sifra_TrosM = @Sifra_TrosM
    AND CAST(s.Sif_Oper AS INT) = @Sif_Oper;
