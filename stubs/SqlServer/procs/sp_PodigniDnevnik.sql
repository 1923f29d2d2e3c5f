-- Stand-in for SQL Server: procedure sp_PodigniDnevnik: one event of the journal by @IdDnevnik (a-vnes_dnev, BazaDnevAkt.Smesti).
SELECT * FROM Dnevnik WHERE IdDnevnik = CAST(@IdDnevnik AS INTEGER);
