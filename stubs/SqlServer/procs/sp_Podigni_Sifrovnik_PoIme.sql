-- Stand-in for SQL Server: procedure sp_Podigni_Sifrovnik_PoIme @Tabela (OpstChkListBox.PopolniLista; the
-- group and subgroup lists of a-toplistavred and the sales reports when Konfig podrcombopoime holds G
-- or P): the codes and names of the code table, from the view lkp_<@Tabela>, in the order of the
-- names.
SELECT Sifra, Ime FROM [lkp_{@Tabela}] ORDER BY Ime, Sifra;
