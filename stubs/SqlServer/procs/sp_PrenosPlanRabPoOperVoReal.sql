-- Stand-in for SQL Server: procedure sp_PrenosPlanRabPoOperVoReal @Sifra_OE, @Datum, @Broj_Dok OUTPUT
-- (a-obr-prenplanvoreal): the unit's planned rows of work for that day become a new document of
-- realised work under the unit's next number, with the planned hours and quantities; no document
-- (number 0) when nothing is planned for the day.
INSERT INTO RabPoOperReal (Sifra_OE, Broj_Dok, Broj_Plan, Datum_Real, StatusDok, Delov_God)
SELECT @Sifra_OE, (SELECT COALESCE(MAX(Broj_Dok), 0) + 1 FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE), MIN(s.Broj_Plan),
    date(@Datum) || ' 00:00:00', NULL, MIN(h.Delov_God)
FROM PlanRabPoOperStav s JOIN PlanRabPoOper h ON h.Sifra_OE = s.Sifra_OE AND h.Broj_Plan = s.Broj_Plan
WHERE s.Sifra_OE = @Sifra_OE AND date(s.Datum_ZaReal) = date(@Datum) HAVING COUNT(*) > 0;
INSERT INTO RabPoOperStavReal (Sifra_OE, Broj_Dok, RbrPozicReal, Sifra_TrosM, Sifra_Div, Sif_Oper, Sif_PodOper, Datum_Realiz, Sifra_Rab,
    Sifra_Mas, Sifra_Mas_Prikl, RabCasovi, IzvrsenaKolicina, NormiranaKolicina, EdCena, Uslovi)
SELECT s.Sifra_OE, (SELECT MAX(Broj_Dok) FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE),
    ROW_NUMBER() OVER (ORDER BY s.Broj_Plan, s.RbrPozic), s.Sifra_TrosM, s.Sifra_Div, s.Sif_Oper, NULL, s.Datum_ZaReal, s.Sifra_Rab,
    s.Sifra_Mas, s.Sifra_Mas_Prikl, s.RabCasoviPlan, s.KolicinaPlan, NULL, 0, NULL
FROM PlanRabPoOperStav s WHERE s.Sifra_OE = @Sifra_OE AND date(s.Datum_ZaReal) = date(@Datum);
SELECT COALESCE((SELECT MAX(Broj_Dok) FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE AND date(Datum_Real) = date(@Datum)
    AND EXISTS (SELECT 1 FROM PlanRabPoOperStav s WHERE s.Sifra_OE = @Sifra_OE AND date(s.Datum_ZaReal) = date(@Datum))), 0) AS Broj_Dok;
