-- Stand-in for SQL Server: procedure sp_PodigniRabNalPPFazi @RabNalID, @Sifra_Oe, @Sifra_PProces,
-- @Sifra_PFaza: the work orders' phase entries (BazaRabNalPPFazi loads one by its key; the review
-- IzvMatic.PregRabNalPPFazi sends no key and lists them all), with the order's number, the process's,
-- phase's and article's names.
SELECT f.Sifra_Oe, f.RabNalID, r.Broj_RabN, f.Sifra_PProces, p.Ime_PProces, f.Sifra_PFaza, z.Ime_PFaza, f.RbrFaza, f.Datum_Dok,
    f.Stornirana, f.Sifra_Art, a.ImeArt, f.Kolic, f.Alt_Kolic, f.CenaNeto, f.LotBr, f.Vodecki, f.OpisRNPPfaza
FROM RabNalPPFazi f LEFT JOIN RabNal r ON r.RabNalID = f.RabNalID LEFT JOIN ProizProces p ON p.Sifra_PProces = f.Sifra_PProces
LEFT JOIN ProizFazi z ON z.Sifra_PFaza = f.Sifra_PFaza LEFT JOIN KatArt a ON a.Sifra_Art = f.Sifra_Art
WHERE (@RabNalID IS NULL OR f.RabNalID = @RabNalID) AND (@Sifra_Oe IS NULL OR f.Sifra_Oe = @Sifra_Oe)
    AND (@Sifra_PProces IS NULL OR f.Sifra_PProces = @Sifra_PProces) AND (@Sifra_PFaza IS NULL OR f.Sifra_PFaza = @Sifra_PFaza)
ORDER BY f.Sifra_Oe, r.Broj_RabN, f.RbrFaza;
