-- Stand-in for SQL Server: procedure sp_BrisiMagStavr_Art (a-pecetik_serbr, the labels' dialog,
-- delete a row: BazaMagStavr.UnvBrisiMagStavr_Art): article @Sifra_Art's warehouse items of the
-- material document @DokrID removed.
DELETE FROM MagStavr WHERE DokrID = @DokrID AND Sifra_Art = @Sifra_Art;
