-- Stand-in for SQL Server: procedure sp_podigni_sifrovnik @Tabela, @Greska OUTPUT: the codes and
-- names of a code table for the code-list combo boxes (OpstTugaComboBox.NapolniPodatoci), from
-- the view lkp_<@Tabela>, in code order. @Greska 0.
SELECT 0 AS Greska;
SELECT Sifra, Ime FROM [lkp_{@Tabela}] ORDER BY Sifra;
