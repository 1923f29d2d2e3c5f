-- Stand-in for SQL Server: procedure SP_VratiPecFiscDokr_KS @Sifra_oe, @Sifra_dok, @Broj_dok, @Pec_Fisc
-- OUTPUT (UnvFiscBaza.ProveriIspecatenoNaFisc; the KS and FlinkME fiscal printer drivers, FiskKS /
-- FiskDrivFlinkME, printing a document): how many times the document went to the fiscal printer
-- (Dokr.Pec_Fisc), 0 for an unknown document; one already printed is refused.
SELECT COALESCE((SELECT Pec_Fisc FROM Dokr WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER)
                 AND Sifra_dok = CAST(@Sifra_dok AS INTEGER) AND Broj_dok = CAST(@Broj_dok AS INTEGER)), 0) AS Pec_Fisc;
