-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevKons (BazaKonsDok.DodeliStavkiOdReader,
-- a-konsdok): the items of consignment document @DevKonsID from DevStavKons in their order, with the
-- article's name and unit.
SELECT s.*, IFNULL(a.imeart, '') AS imeart, IFNULL(a.Edmera, '') AS sedmera
FROM DevKons d JOIN DevStavKons s ON s.Sifra_Oe = d.Sifra_OE AND s.Sifra_Dok = d.Sifra_Dok AND s.Broj_Kons = d.Broj_Kons
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE d.DevkonsID = @DevKonsID ORDER BY s.Rbr;
