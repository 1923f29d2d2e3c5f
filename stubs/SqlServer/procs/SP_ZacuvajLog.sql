-- Stand-in for SQL Server: procedure SP_ZacuvajLog, one event of the system log (OpstLog).
INSERT INTO OpstLog (ImeLog, Korisnik, Koga, Izvor, Tekst, Kod, Tip) VALUES (@imelog, @korisnik, @koga, @izvor, @tekst, @kod, @tip);
