-- Stand-in for SQL Server: procedure SP_ZacuvajWhmLokacGrupi @Sifra_Oe, @Sifra_Gr, @Lokac_ID,
-- @Prioritet: one location of an article group (a-whmlokacgrupi, one call per grid row).
INSERT OR REPLACE INTO WhmLokacGrupi (Sifra_Oe, Sifra_Gr, Lokac_ID, Prioritet) VALUES (@Sifra_Oe, @Sifra_Gr, @Lokac_ID, @Prioritet);
