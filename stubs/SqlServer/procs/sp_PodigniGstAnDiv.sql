-- Stand-in for SQL Server: procedure sp_PodigniGstAnDiv (a-gknal with Konfig divizspec D/T, a
-- journal's posting on an account kept by division moved onto: BazaTenokGstAnDiv.PodigniGstAnDiv):
-- the parts of posting @GStID (and @AnID when sent) per division, with their cost centre, kind of
-- cost and fourth cost split and those names.
SELECT d.Sifra_Div, d.Dolzi, d.Pobaruva, d.Sifra_TrosM, m.ImeTrosM, d.Sifra_TrosV, v.ImeTrosV, d.Sifra_4Tros, c.Ime4Tros
FROM GstAnDiv d LEFT JOIN TrosokMesto m ON m.Sifra_TrosM = d.Sifra_TrosM LEFT JOIN TrosokVid v ON v.Sifra_TrosV = d.Sifra_TrosV
     LEFT JOIN Trosok4Tip c ON c.Sifra_4Tros = d.Sifra_4Tros
WHERE d.GStID = @GStID AND (@AnID IS NULL OR d.AnID = @AnID)
ORDER BY d.Sifra_Div;
