-- Stand-in for SQL Server: procedure sp_ZacuvajKatLokProm_Inic @Sifra_Art, @Nova_Lok (BazaArtikl,
-- a-katart with Konfig sifavtodel D, a new article): its first location is written down among the
-- articles' location changes (KatLokProm, read by a-art_promlok), from no location, today.
INSERT INTO KatLokProm (Sifra_Art, Stara_Lok, Nova_Lok, Datum, Opis_Dok, Sifra_Kup)
VALUES (@Sifra_Art, '', @Nova_Lok, datetime('now', 'localtime'), 'nov artikl', NULL);
