-- Stand-in for SQL Server: procedure sp_PodigniFKluc @Sifra_Kluc (BazaFKluc.Podigni: the names of
-- the keys in a-gknal's financial keys' dialog, Konfig finizvsys D): one financial key from FKluc.
SELECT Sifra_Kluc, ImeKluc, Kto_Anal, DPKluc FROM FKluc WHERE Sifra_Kluc = CAST(@Sifra_Kluc AS INTEGER);
