-- Stand-in for SQL Server: procedure sp_PodigniDevCar @ANID (BazaFinDok.PodigniDodatno: a saved
-- customs document of a-devkalk, TipDevKalk C, opened): its cost lines from DevCar, in the order
-- they were saved.
SELECT AnId AS anid, Opis AS opis, Iznos AS iznos FROM DevCar WHERE AnId = @ANID ORDER BY Rbr;
