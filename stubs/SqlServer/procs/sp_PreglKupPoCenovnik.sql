-- Stand-in for SQL Server: procedure sp_PreglKupPoCenovnik, the specification of the clients' price
-- lists (a-spec_cenpokomint): each client of the range with its prices and their special-price
-- periods; an empty bound comes as NULL.
SELECT c.Sifra_Kup, k.ImeKup, c.Sifra_Art AS Sifra_art, a.ImeArt, a.EdMera AS Edmera, c.Cena, c.Popust,
       c.SpeCena, c.SpePopust, c.PocDatum, c.KrajDatum, c.KojCenovnik, c.Aktiven
FROM Cenovnik c JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = c.Sifra_Kup
WHERE (@Sifra_Kup_Od IS NULL OR c.Sifra_Kup >= @Sifra_Kup_Od)
  AND (@Sifra_Kup_Do IS NULL OR c.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@KojCenovnik IS NULL OR c.KojCenovnik = @KojCenovnik)
ORDER BY c.Sifra_Kup, c.Sifra_Art;
