-- Stand-in for SQL Server: procedure sp_DajKolicUslCeniArt (UnvRabat.ZemiKolicCeniArt; a-matdok
-- saving an outgoing document with Konfig kolicuslceni D): the articles that have
-- quantity-dependent prices in force today (KolicUslCeni).
SELECT DISTINCT Sifra_Art
FROM KolicUslCeni
WHERE (Datum_Od IS NULL OR date(Datum_Od) <= date('now', 'localtime'))
  AND (Datum_Do IS NULL OR date(Datum_Do) >= date('now', 'localtime'))
ORDER BY Sifra_Art;
