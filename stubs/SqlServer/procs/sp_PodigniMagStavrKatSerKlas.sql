-- Stand-in for SQL Server: procedure sp_PodigniMagStavrKatSerKlas, the serial numbers of one document,
-- printed under it (Konfig MatDokSoSerBr D: IzvMater.FakturaKalkulacija, IzvMater.TovarenList,
-- IzvMater.IspNabCeni): the warehouse items (MagStavr) of document @Sifra_OE/@Sifra_Dok/@Broj_Dok
-- whose serial number (SpecOzn) is in the serial catalogue (KatSerKlas), with its other numbers,
-- description and year made.
SELECT m.Rbr, m.Sifra_Art, k.ImeArt, m.Kolic, c.KontrSer, c.KontrSerExt, c.AltKontrSer, c.Opis, c.GodProiz,
       c.Masa_Kgr, c.Sila_KW
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
JOIN KatSerKlas c ON c.Sifra_Art = m.Sifra_Art AND c.KontrSer = m.SpecOzn
LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY m.Rbr, m.MagStavrID;
