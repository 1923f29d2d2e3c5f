-- Stand-in for SQL Server: procedure sp_PodigniSostav, the bill of material of one article
-- (BazaSostav.Smesti reads Sifra_Art and Za_Kolku of the first row, PodigniDodatno every row's
-- material, its name and unit from KatArt, quantity and price). No rows: a new bill.
SELECT s.Sifra_Art, s.Za_Kolku, s.Sifra_Sur, k.ImeArt AS Imesur, k.EdMera AS EdMeraSur, s.Ima_Kolic, s.Cena,
    s.VodeckiArtikal, s.KolicZbir, s.FiraProc, s.Sifra_Formula
FROM Sostav s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
WHERE s.Sifra_Art = @Sifra_Art ORDER BY s.rowid;
