-- Stand-in for SQL Server: procedure sp_PodigniMatic @Sifra, @Tabela (@ImeTugaSifra): the shared
-- record reader of the code tables (BazaArtikl, BazaKomint, BazaTarifi ... ParamPodigni). Reads
-- the view Matic_<@Tabela>: the stored row with every column the table's Baza*.Smesti reads and
-- Kluc, its code; no row when the code is not stored.
-- @ImeTugaSifra changes nothing: the views always carry the linked codes' names (Ime_ columns).
SELECT * FROM [Matic_{@Tabela}] WHERE Kluc = rtrim(@Sifra);
