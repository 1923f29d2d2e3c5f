-- Stand-in for SQL Server: procedure SP_AzurPecFiscDokr_KS @Sifra_oe, @Sifra_dok, @Broj_dok
-- (UnvFiscBaza.MarkirajIspecatenoNaFisc; the KS and FlinkME fiscal printer drivers after the receipt
-- printed without error): the document counts one more print on the fiscal printer (Dokr.Pec_Fisc).
UPDATE Dokr SET Pec_Fisc = COALESCE(Pec_Fisc, 0) + 1
WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Sifra_dok = CAST(@Sifra_dok AS INTEGER) AND Broj_dok = CAST(@Broj_dok AS INTEGER);
