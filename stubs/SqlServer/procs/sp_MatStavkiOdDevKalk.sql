-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevKalk @Sifra_oe, @Sifra_Dok, @Broj_Kalk
-- (BazaDevKalk.DodeliStavkiOdReader, a-devkalk): a calculation's items from DevStavk with the
-- article's name and unit, the value in the currency (iznos) and its taxes in denars.
SELECT s.*, k.imeart AS imeart, k.imeart AS ime, k.Edmera AS sedmera, ROUND(s.Kolic * s.DevCena * (1 - IFNULL(s.Uces, 0) / 100), 2) AS iznos,
       ROUND(s.Kolic * s.NabCena * IFNULL(s.POsn, 0) / 100, 2) AS danok1, 0 AS danok2, '' AS opis, NULL AS LotBr, NULL AS ImeBoja, NULL AS ImeVelic
FROM DevStavk s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_oe = @Sifra_oe AND s.Sifra_Dok = @Sifra_Dok AND s.Broj_kalk = @Broj_Kalk ORDER BY s.RBr;
