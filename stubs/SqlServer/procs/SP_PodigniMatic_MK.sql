-- Stand-in for SQL Server: procedure SP_PodigniMatic_MK @Sifra, @Tabela (@ImeTugaSifra): the record
-- reader of the code tables with text keys (BazaKatHier.ParamPodigni): the stored row of the view
-- Matic_<@Tabela>, as sp_PodigniMatic; no row when the code is not stored.
-- @ImeTugaSifra changes nothing: the views always carry the linked codes' names (Ime_ columns).
SELECT * FROM [Matic_{@Tabela}] WHERE Kluc = rtrim(@Sifra);
