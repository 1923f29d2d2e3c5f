-- Stand-in for SQL Server: procedure sp_ZacuvajPlanRabPoOperStav, one row of a plan of work per
-- operation (a-plan-rab-po-oper, BazaPlanRabPoOper.CistoDodatnoNov).
INSERT INTO PlanRabPoOperStav (Sifra_OE, Broj_Plan, RbrPozic, Datum_ZaReal, Sifra_Div, Sifra_TrosM, Sif_Oper, Sifra_Rab, Sifra_Mas,
    Sifra_Mas_Prikl, RabCasoviPlan, KolicinaPlan)
VALUES (@Sifra_OE, @Broj_Plan, @RbrPozic, date(@Datum_ZaReal) || ' 00:00:00', @Sifra_Div, @Sifra_TrosM, @Sif_Oper, @Sifra_Rab, @Sifra_Mas,
    @Sifra_Mas_Prikl, @RabCasoviPlan, @KolicinaPlan);
