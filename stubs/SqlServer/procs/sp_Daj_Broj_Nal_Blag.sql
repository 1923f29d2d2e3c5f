-- Stand-in for SQL Server: procedure sp_Daj_Broj_Nal_Blag (SrvFin.Daj_Broj_Nal_Blag: the cash
-- receipt of a fiscal print with Konfig fisc_pec_plak_vnesi 'D', journal type Sifra_Nal_Blag_Fisc):
-- @Broj_Nal, the journal of type @Sifra_Nal dated @Datum_Nal (the highest number of that day), else
-- the next number of the type (its highest in Nalozi plus one, 1 for the first).
SELECT IFNULL((SELECT MAX(Broj_Nal) FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INT) AND date(Datum_Nal) = date(@Datum_Nal)),
              (SELECT IFNULL(MAX(Broj_Nal), 0) + 1 FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INT))) AS Broj_Nal;
