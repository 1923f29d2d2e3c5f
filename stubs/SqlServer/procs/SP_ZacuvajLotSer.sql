-- Stand-in for SQL Server: procedure SP_ZacuvajLotSer (a-pecetik_serbr with Konfig SerBrVoMagStavr,
-- the labels' dialog, F8: BazaLotSer.ZacuvajStavki): one serial code made for an article's label,
-- with its position in the set and the set's size.
INSERT INTO LotSer (SpecOzn, Sifra_Art, TugaOzn, RbrVoSet, Tip_Set, KolkuVoSet, Status_Spec)
VALUES (@SpecOzn, @Sifra_Art, @TugaOzn, @RbrVoSet, @Tip_Set, @KolkuVoSet, @Status_Spec);
