-- Stand-in for SQL Server: procedure sp_BrisiLotSer_PoDokrId (a-pecetik_serbr, the labels' dialog,
-- delete the labels: BazaLotSer.BrisiLotSer_PoDokrId): the serial codes of the warehouse items of
-- document @DokrID removed (its items themselves go next, sp_BrisiMagStavr).
DELETE FROM LotSer WHERE SpecOzn IN (SELECT SpecOzn FROM MagStavr WHERE DokrID = @DokrID);
