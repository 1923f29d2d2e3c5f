-- Stand-in for SQL Server: procedure sp_Pregl_Katart_Kratok @sifra_art, the short article card the
-- document screens read when an item's article is typed (MaskDGen, MaskDevFra, MaskDevKalk(Skr),
-- MaskDevNar, MaskDokRabNal, MaskKonsDok, MaskZapPrerab, ObrPromKor): the tariff with its rate,
-- unit, weights, package factor, location, customs number with its duty rate (CBroevi) and loss rate.
-- No row for an unknown article (the screens keep their fields then).
SELECT a.Sifra_Art, a.Sifra_Tar, COALESCE(t.ProcOsn, 0) AS ProcOsn, a.EdMera,
       COALESCE(a.ImaBroevi, 0) AS ImaBroevi, COALESCE(a.Tezina, 0) AS Tezina,
       COALESCE(a.BTezina, 0) AS BTezina, COALESCE(a.ImaKomerc, 0) AS ImaKomerc,
       COALESCE(a.RokKontrDali, '') AS RokKontrDali, COALESCE(a.Lokacija, '') AS Lokacija,
       COALESCE(a.CarBroj, '') AS CarBroj, COALESCE(c.Stapka, 0) AS Stapka,
       COALESCE(a.ProcKalo, 0) AS ProcKalo
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar LEFT JOIN CBroevi c ON c.CarBroj = a.CarBroj
WHERE a.Sifra_Art = @sifra_art;
