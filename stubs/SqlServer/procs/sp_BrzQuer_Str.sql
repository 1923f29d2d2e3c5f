-- Stand-in for SQL Server: procedure sp_BrzQuer_Str @Tabela, @Kluc, @VrKluc, @Pole (UnvBrzQuer.EdnoPoleStr /
-- EdnoPoleDec; a-matdok's items with Konfig pakuv_maska D read an article's pack size this way):
-- the value of column @Pole of the row of table @Tabela whose column @Kluc is @VrKluc, as dynamic
-- SQL would read it.
SELECT [{@Pole}] FROM [{@Tabela}] WHERE [{@Kluc}] = @VrKluc LIMIT 1;
