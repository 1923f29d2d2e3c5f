-- Stand-in for SQL Server: procedure sp_PodigniFiStavki @FiId: a financial table's rows in order, with the
-- names of their unit and group of units (a-fitab).
SELECT s.*, o.ImeOrg, g.Ime_GrOrg FROM FiStavki s LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE LEFT JOIN GrOrg g ON g.Sif_GrOrg = s.Sifra_GrOrg
WHERE s.FiID = @FiId ORDER BY s.RbrFi;
