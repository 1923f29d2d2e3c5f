-- Stand-in for SQL Server: procedure sp_StavkiPoDokZbirna, the items of one collective invoice to
-- print (a type with Dali_Accru D: IzvMater.FakturaKalkulacija, IzvMater.TovarenList): the items of
-- the delivery notes the collective invoice @Sifra_OE/@Sifra_Dok/@Broj_Dok gathers (DokrZbSta), with
-- the item columns SP_StavkiPoDok gives (the article's name and unit, the line amount) and the note
-- each comes from (Ispratnica), in the order of the notes and their items. @ZbPoArt (Konfig
-- ZbFakt_ZbPoArt) set: one line per article, price and discount, quantities and amounts summed.
-- @Sifra_Kup, when given, keeps that client's notes.
WITH s AS (
    SELECT s.*, z.Rbr AS ZbRbr, d.Sifra_dok || '/' || d.Broj_dok AS Ispr,
           ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS LIznos,
           CASE WHEN IFNULL(@ZbPoArt, '') = '' THEN CAST(s.DokID AS TEXT)
                ELSE s.Sifra_Art || '|' || s.DokCena || '|' || IFNULL(s.Uces, 0) END AS Kluc
    FROM DokrZbSta z JOIN Dokr d ON d.DokrID = z.DokrID JOIN Stavr s ON s.DokrID = d.DokrID
    WHERE z.Sifra_OE = @Sifra_OE AND z.Sifra_Dok = @Sifra_Dok AND z.Broj_Dok = @Broj_Dok
      AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup))
SELECT MIN(s.DokID) AS DokID, MIN(s.DokrID) AS DokrID, @Sifra_OE AS Sifra_OE, @Sifra_Dok AS Sifra_Dok, @Broj_Dok AS Broj_Dok,
       MIN(s.Datum_Dok) AS Datum_Dok, s.Sifra_Art, s.Sifra_Kup, s.VlIzl, SUM(s.Kolic) AS Kolic, s.Cena, s.DokCena, s.MagCena,
       s.NabCena, s.POsn, s.PTar, IFNULL(s.Uces, 0) AS Uces, s.DanDokCena, s.KontrSer, s.LotBr, SUM(IFNULL(s.BrAmbal, 0)) AS BrAmbal,
       SUM(IFNULL(s.Alt_Kolic, 0)) AS Alt_Kolic, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl,
       IFNULL(k.Tezina, 0) AS Tezina, IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, IFNULL(k.Nom, '') AS Nomen, IFNULL(k.ImeArt2, '') AS ImeArt2,
       IFNULL(k.Alt_Ime, '') AS Alt_Ime, IFNULL(k.DeklArt, '') AS DeklArt, k.Sifra_Tar AS Sifra_Tar, IFNULL(p.Ime_Podg, '') AS Ime_Podg,
       CASE WHEN COUNT(*) = 1 THEN MIN(s.Ispr) ELSE '' END AS Ispratnica, SUM(s.LIznos) AS Iznos
FROM s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
GROUP BY s.Kluc
ORDER BY MIN(s.ZbRbr), MIN(s.RBr), MIN(s.DokID);
