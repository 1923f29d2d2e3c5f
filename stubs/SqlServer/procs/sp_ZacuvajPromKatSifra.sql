-- Stand-in for SQL Server: procedure sp_ZacuvajPromKatSifra (a-prom-artsif, ObrPromSifArt.LogirajPromena):
-- an article code change written to the log PromKatSifra: @sifra_art_Star, @sifra_art_Nov, now, the
-- connection's login and @Uspesno ('N' for a change refused or failed; 'D' when not sent); @Greska 0.
INSERT INTO PromKatSifra (Sifra_Art_Star, Sifra_Art_Nov, Datum, Korisnik, Uspesno)
VALUES (@sifra_art_Star, @sifra_art_Nov, datetime('now', 'localtime'), @suser_sname, IFNULL(@Uspesno, 'D'));
SELECT 0 AS Greska;
