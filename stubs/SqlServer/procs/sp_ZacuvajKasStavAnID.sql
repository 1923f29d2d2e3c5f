-- Stand-in for SQL Server: procedure sp_ZacuvajKasStavAnID @KStaID, @AnID (BazaKasStav): the
-- entry's financial document (NULL: none).
UPDATE KasStav SET AnID = @AnID WHERE KStaID = @KStaID;
