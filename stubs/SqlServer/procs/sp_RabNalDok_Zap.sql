-- Stand-in for SQL Server: procedure sp_RabNalDok_Zap @Sifra_OERab, @Broj_RabN, @Tip_RabStav
-- [, @RabNal_So_Polupr, @PrikKolicKG, @DajKarakteristiki] (IzvMater.PecRabNalZap: a-zprerab's
-- "confirm and print" with Konfig rabnal_gen_zap D): processing record @Sifra_OERab / @Broj_RabN of
-- the records' own store (RabNal_Zap) with the items of its documents of kind @Tip_RabStav (T its
-- consumption, P its production: DokRabNal rows carrying the record's RabnalID_Zap), one row per item.
SELECT r.Sifra_oeRab AS Sifra_OERab, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Sifra_Kup, k.ImeKup, r.Opis, r.Lot,
       d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.DokCena, s.LotBr, s.Kolic * s.DokCena AS Iznos
FROM RabNal_Zap r
JOIN DokRabNal dr ON dr.RabnalID_Zap = r.RabNalID AND IFNULL(dr.Tip_RabStav, 'T') = @Tip_RabStav
JOIN Dokr d ON d.DokrID = dr.DokrID
JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
ORDER BY d.Sifra_dok, d.Broj_dok, s.RBr;
