-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevKalk_Mag @Sifra_oe, @Sifra_Dok, @Broj_Kalk
-- (BazaDevKalk.DodeliStavkiOdReader, a-devkalk with Konfig daliboivel D): the calculation's items as
-- sp_MatStavkiOdDevKalk gives them, one row a warehouse item (MagStavr) of the calculation's
-- material document (Dokr of the unit, type and DevKalk.Broj_dok) for the item's article, with its
-- quantity, lot ("article colour:size") and the colour's and size's names (Boja, Velicina); an item
-- with no warehouse item comes once, without a lot.
SELECT s.*, IFNULL(ABS(m.Kolic), s.Kolic) AS kolic, k.imeart AS imeart, k.imeart AS ime, k.Edmera AS sedmera,
       ROUND(IFNULL(ABS(m.Kolic), s.Kolic) * s.DevCena * (1 - IFNULL(s.Uces, 0) / 100), 2) AS iznos,
       ROUND(IFNULL(ABS(m.Kolic), s.Kolic) * s.NabCena * IFNULL(s.POsn, 0) / 100, 2) AS danok1, 0 AS danok2, '' AS opis,
       m.LotBr AS LotBr,
       (SELECT b.ImeBoja FROM Boja b WHERE instr(m.LotBr, ' ') > 0 AND instr(m.LotBr, ':') > instr(m.LotBr, ' ')
           AND b.Sifra_Boja = CAST(substr(m.LotBr, instr(m.LotBr, ' ') + 1, instr(m.LotBr, ':') - instr(m.LotBr, ' ') - 1) AS INT)) AS ImeBoja,
       (SELECT v.ImeVelic FROM Velicina v WHERE instr(m.LotBr, ':') > 0 AND v.Sifra_Velic = CAST(substr(m.LotBr, instr(m.LotBr, ':') + 1) AS INT)) AS ImeVelic
FROM DevStavk s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN MagStavr m ON m.Sifra_Art = s.Sifra_Art AND m.DokrID = (SELECT d.DokrID FROM DevKalk c JOIN Dokr d
    ON d.Sifra_oe = c.Sifra_oe AND d.Sifra_dok = c.Sifra_Dok AND d.Broj_dok = c.Broj_dok
    WHERE c.Sifra_oe = s.Sifra_oe AND c.Sifra_Dok = s.Sifra_Dok AND c.Broj_kalk = s.Broj_kalk LIMIT 1)
WHERE s.Sifra_oe = @Sifra_oe AND s.Sifra_Dok = @Sifra_Dok AND s.Broj_kalk = @Broj_Kalk ORDER BY s.RBr, m.Rbr;
