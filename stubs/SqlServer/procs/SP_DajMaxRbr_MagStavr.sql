-- Stand-in for SQL Server: procedure SP_DajMaxRbr_MagStavr (a-pecetik_serbr, the labels' dialog,
-- F8: BazaMagStavr.DajMaxRbrMagStavr): in @MaxRbr the highest line number of the warehouse items
-- of document @Sifra_Oe / @Sifra_Dok / @Broj_Dok (0 for none), which the new items follow.
SELECT COALESCE(MAX(m.Rbr), 0) AS MaxRbr FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok;
