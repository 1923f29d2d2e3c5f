-- Stand-in for SQL Server: procedure SP_PodigniMagStavr_DokrIDArt (BazaMagStavr.UnvPodigniMagStavr_Art
-- and Postavi_1_Lotovi): article @Sifra_Art's warehouse items of the material document @DokrID in
-- their order, as SP_PodigniMagStavr_DokrID gives a document's items.
SELECT m.*, k.ImeArt, k.EdMera, k.ImaKomerc, d.Sifra_dok AS Sifra_Dok,
       CASE WHEN t.Plus_Minus = '-' THEN -1 ELSE 1 END AS Znak
FROM MagStavr m LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
     LEFT JOIN Dokr d ON d.DokrID = m.DokrID LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
WHERE m.DokrID = @DokrID AND m.Sifra_Art = @Sifra_Art
ORDER BY m.Rbr, m.MagStavrID;
