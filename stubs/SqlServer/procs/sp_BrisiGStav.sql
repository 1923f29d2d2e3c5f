-- Stand-in for SQL Server: procedure sp_BrisiGStav @GStID (BazaGStav): the posting goes.
DELETE FROM GStav WHERE GStID = @GStID;
