-- Stand-in for SQL Server: procedure sp_ZacuvajStaDokrOdobr (BazaDokrOdobr.CistoZacuvajExtraDodatno,
-- a-stadokrodobr): one article line of an approval per document, with the approval's way of
-- computing, kept in StaDokrOdobr.
INSERT INTO StaDokrOdobr (DokrId, Sifra_Oe, Sifra_Dok, Broj_Dok, Imadodatna, VlIzl, Datum_Dok, ZadolzDali, NacinPresm, DanNacinPresm, ImaDanok,
                          Rbr, Sifra_Art, ImeMat, Kolic, BaznaCena, ProcOz, EdOdobrNeto, OdobrNeto, POsn, OdobrBruto)
VALUES (@DokrId, @Sifra_Oe, @Sifra_Dok, @Broj_Dok, @Imadodatna, @VlIzl, @Datum_Dok, @ZadolzDali, @NacinPresm, @DanNacinPresm, @ImaDanok,
        @Rbr, @Sifra_Art, @ImeMat, @Kolic, @BaznaCena, @ProcOz, @EdOdobrNeto, @OdobrNeto, @POsn, @OdobrBruto);
