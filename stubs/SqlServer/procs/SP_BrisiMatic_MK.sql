-- Stand-in for SQL Server: procedure SP_BrisiMatic_MK @Sifra, @Tabela: the delete of a code table's
-- record with a text key (BazaKatHier), through the view Matic_<@Tabela> as SP_BrisiMatic.
DELETE FROM [Matic_{@Tabela}] WHERE Kluc = rtrim(@Sifra);
