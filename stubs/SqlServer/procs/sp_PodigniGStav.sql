-- Stand-in for SQL Server: procedure sp_PodigniGStav @GStID (BazaGStav.Smesti): one posting.
SELECT * FROM GStav WHERE GStID = @GStID;
