-- Stand-in for SQL Server: procedure SP_DajMaxSpecOzn_LotSer (a-pecetik_serbr, the labels' dialog:
-- BazaLotSer.DajMaxSpecOzn): in @MaxSpecOzn the highest serial code made so far for article
-- @Sifra_Art ('' for none), which the next codes follow.
SELECT COALESCE(MAX(SpecOzn), '') AS MaxSpecOzn FROM LotSer WHERE Sifra_Art = @Sifra_Art;
