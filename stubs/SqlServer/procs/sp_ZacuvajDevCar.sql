-- Stand-in for SQL Server: procedure sp_ZacuvajDevCar @AnId, @opis, @Iznos (BazaFinDok.DodatnoNov: a
-- customs document of a-devkalk's tab "m-cardok", TipDevKalk C, saved): one of its cost lines
-- (description and amount) into DevCar, in the order they come.
INSERT INTO DevCar (AnId, Opis, Iznos) VALUES (@AnId, @opis, @Iznos);
