-- Stand-in for SQL Server: procedure sp_Prov_Moze_Promena_Kup (FiskKS.PecatiEdenDok, the fiscal print
-- of a document with Konfig sifra_kup_fisc set, before the document takes that buyer): @MozePromena
-- 'D' when the document @Sifra_Oe/@Sifra_Dok/@Broj_DOk exists and no cash item (KasStav by DokrId)
-- pays it, else 'N'.
SELECT CASE WHEN EXISTS (SELECT 1 FROM Dokr d WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_DOk)
             AND NOT EXISTS (SELECT 1 FROM Dokr d JOIN KasStav k ON k.DokrId = d.DokrID
                             WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_DOk)
            THEN 'D' ELSE 'N' END AS MozePromena;
