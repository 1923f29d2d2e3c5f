-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevFra_Mag @DevFraID (BazaDevFra.DodeliStavkiOdReader,
-- a-devfri with Konfig daliboivel D): the invoice's items as sp_MatStavkiOdDevFra gives them, with the
-- lot of the article's item on the invoice's material document (Stavr.LotBr; the lot names
-- article, colour and size as "article colour:size") and the colour's and the size's names (Boja,
-- Velicina).
SELECT s.*, s.Kolic AS kolic, s.DevCena AS devcena, s.DenCena AS dencena, k.imeart AS imeart, k.Edmera AS sedmera,
       IFNULL(s.ImeMat, '') AS imemat, IFNULL(k.tezina, 0) AS tezina, IFNULL(s.EdmSto, '') AS edmsto,
       (SELECT p.ImeKup FROM DevFra f LEFT JOIN Komint p ON p.Sifra_Kup = f.Sifra_Kup WHERE f.DevFraID = s.DevFraID) AS ImeKup,
       m.LotBr AS LotBr,
       (SELECT b.ImeBoja FROM Boja b WHERE instr(m.LotBr, ' ') > 0 AND instr(m.LotBr, ':') > instr(m.LotBr, ' ')
           AND b.Sifra_Boja = CAST(substr(m.LotBr, instr(m.LotBr, ' ') + 1, instr(m.LotBr, ':') - instr(m.LotBr, ' ') - 1) AS INT)) AS ImeBoja,
       (SELECT v.ImeVelic FROM Velicina v WHERE instr(m.LotBr, ':') > 0 AND v.Sifra_Velic = CAST(substr(m.LotBr, instr(m.LotBr, ':') + 1) AS INT)) AS ImeVelic
FROM DevFraStavk s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Stavr m ON m.DokID = (SELECT m2.DokID FROM DevFra f JOIN Dokr d ON d.Sifra_oe = f.Sifra_oe AND d.Sifra_dok = f.Sifra_dok AND d.Broj_dok = f.Broj_DevF
    JOIN Stavr m2 ON m2.DokrID = d.DokrID AND m2.Sifra_Art = s.Sifra_Art WHERE f.DevFraID = s.DevFraID ORDER BY m2.RBr LIMIT 1)
WHERE s.DevFraID = @DevFraID ORDER BY s.RBr;
