-- Stand-in for SQL Server: procedure sp_list_ekvivart (a-ekvivart, the Pregled button: IzvEdnost.PregEkvivArt):
-- every group of articles that replace each other (EkvivArt), its articles in order, with their
-- names and how many of each replace one.
SELECT e.IdEkviv, e.Rbr, e.Sifra_Art, a.ImeArt, a.EdMera, e.Za_Kolku
FROM EkvivArt e LEFT JOIN KatArt a ON a.Sifra_Art = e.Sifra_Art
ORDER BY e.IdEkviv, e.Rbr, e.Sifra_Art;
