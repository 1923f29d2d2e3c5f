-- Report options (procedures M-Z): salesman 18, outside every group, and the route plans
-- valid from 1.9.2027 on Wednesdays of salesman 87 (group G87: client 008701) and of salesman 18
-- (client 008702), for a-preglrutiplan's group of salesmen.
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (18, 'Patnik 18', 'D');
INSERT INTO RutiPlan (Sifra_Pat, Datum_Od, DenOdNedela, Rbr, Sifra_Kup, Sifra_Obj) VALUES
    ('87', '2027-09-01', '3', 1, '008701', NULL), ('18', '2027-09-01', '3', 1, '008702', NULL);
