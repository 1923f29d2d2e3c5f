-- Stand-in for SQL Server: procedure sp_BrisiLotSer_PoDokrId_Art (a-pecetik_serbr, the labels'
-- dialog, delete a row: BazaLotSer.BrisiLotSer_PoDokrId_Art): the serial codes of article
-- @Sifra_Art's warehouse items of document @DokrID removed.
DELETE FROM LotSer WHERE SpecOzn IN (SELECT SpecOzn FROM MagStavr WHERE DokrID = @DokrID AND Sifra_Art = @Sifra_Art);
