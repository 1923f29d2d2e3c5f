-- Stand-in for SQL Server: procedure sp_MaxIDDnevnik @MaxIdDnevnik OUTPUT (PodgKartIOS, a-kartkup's
-- reminder with "write to the diary": the reminder is entered under the next number): the highest
-- number of the diary of activities (Dnevnik), 0 when it is empty.
SELECT COALESCE(MAX(IdDnevnik), 0) AS MaxIdDnevnik FROM Dnevnik;
