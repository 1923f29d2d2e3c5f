-- Stand-in for SQL Server: procedure sp_BrisiKasStavDetal @KStaID (BazaKasStav): the entry's split.
DELETE FROM KasStavDetal WHERE KStaID = @KStaID;
