-- Stand-in for SQL Server: procedure sp_PregledPrivilegii (a-privil, the Pregled button:
-- IzvEdnost.PregledPrivil): every right of a user group on a screen or operation (Privilegii); Opis
-- is left empty for the report to fill with the operation's menu text.
SELECT Sifra_GrKor, Operacija, '' AS Opis, Gener_Moze, Vnes, Izmena, Brisenje, Pregled
FROM Privilegii ORDER BY Sifra_GrKor, Operacija;
