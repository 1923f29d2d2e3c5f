-- Stand-in for SQL Server: procedure sp_PodigniDeklArtZaDevNar @Sifra_OE, @Broj_DevN, @Sifra_Nar, the
-- declarations printed under a foreign-currency order's delivery form (a-pec_devprofakt without
-- values, Konfig DevNar_Dekl D: IzvMater.DevProFakt): for each article of the order (DevNarStavk) its
-- declarations (DeklArt) that are for the order's buyer or for no buyer in particular (DeklArtKup),
-- with their text, name and instructions.
SELECT DISTINCT s.Sifra_Art, a.Ozn, IFNULL(a.ImeArt, k.ImeArt) AS ImeArt, a.DeklTekst, a.Upatstvo, a.Sifra_KatPak
FROM DevNar n JOIN DevNarStavk s ON s.DevNarId = n.DevNarId
JOIN DeklArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_OE AND n.Broj_DevN = @Broj_DevN AND n.Sifra_Nar = @Sifra_Nar
  AND (NOT EXISTS (SELECT 1 FROM DeklArtKup u WHERE u.Sifra_Art = a.Sifra_Art AND u.Ozn = a.Ozn)
       OR EXISTS (SELECT 1 FROM DeklArtKup u WHERE u.Sifra_Art = a.Sifra_Art AND u.Ozn = a.Ozn AND u.Sifra_Kup = n.Sifra_Kup))
ORDER BY s.Sifra_Art, a.Ozn;
