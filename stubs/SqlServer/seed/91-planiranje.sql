-- Seed of the planning area (issue 22, planning and costing): the article plans of an org unit
-- (a-plan-az by month, a-plan-az-god for the year; BazaPlanAz), one header per unit, plan name,
-- year and kind (PlanGodMes 'M' monthly, 'G' yearly) and one item per article and month (month 0
-- in a yearly plan).
CREATE TABLE PlanAz (
    Sifra_OE INT, ImePlan NVARCHAR(30) COLLATE NOCASE, Godina INT, PlanGodMes NCHAR(1),
    PRIMARY KEY (Sifra_OE, ImePlan, Godina, PlanGodMes)
);
CREATE TABLE PlanAzSta (
    Sifra_OE INT, ImePlan NVARCHAR(30) COLLATE NOCASE, Godina INT, PlanGodMes NCHAR(1), Rbr INT,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Mesec INT, Kolic DECIMAL, Vred DECIMAL, Proc DECIMAL, Cena DECIMAL
);
-- Unit 1's monthly sales plan for 2026: sugar 001002, 100 kg a month in the first quarter.
INSERT INTO PlanAz VALUES (1, 'PRODAZBA', 2026, 'M');
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena)
SELECT 1, 'PRODAZBA', 2026, 'M', 1, '001002', m, CASE WHEN m <= 3 THEN 100 ELSE 0 END, 0, 0, 0
FROM (SELECT 1 AS m UNION ALL SELECT 2 UNION ALL SELECT 3 UNION ALL SELECT 4 UNION ALL SELECT 5 UNION ALL SELECT 6
      UNION ALL SELECT 7 UNION ALL SELECT 8 UNION ALL SELECT 9 UNION ALL SELECT 10 UNION ALL SELECT 11 UNION ALL SELECT 12);
