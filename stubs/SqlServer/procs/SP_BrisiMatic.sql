-- Stand-in for SQL Server: procedure SP_BrisiMatic @Sifra, @Tabela: the shared delete of a code
-- table's record (BazaTarifi, BazaGrupi, BazaPodgrupi, BazaKomint ... ParamBrisi). Deletes through
-- the view Matic_<@Tabela>, whose INSTEAD OF DELETE trigger deletes the stored row. BazaKBanki sends
-- @Sifra_kup, @RbrBan and no @Tabela: the view Matic_, a client's bank account.
DELETE FROM [Matic_{@Tabela}] WHERE Kluc = IFNULL(rtrim(@Sifra), rtrim(@Sifra_kup) || '/' || CAST(@RbrBan AS INT));
