-- Stand-in for SQL Server: procedure sp_BrisiKasStav @KStaID (BazaKasStav.ParamBrisi): the entry goes.
DELETE FROM KasStav WHERE KStaID = @KStaID;
