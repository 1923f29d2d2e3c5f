-- Stand-in for SQL Server: procedure sp_ZacuvajRazlProd, one item of a retail price-difference
-- document (BazaRazlProd.CistoDodatnoNov calls it once per item).
INSERT INTO RazlProd (Sifra_oe, Broj_RazlProd, VlIzl, Iznos_Razl, Sifra_nal, Broj_nal, Datum_Dok, Sifra_Art, PTar, POsn, Kolic, StaraCena, NovaCena, DanVredn)
VALUES (@Sifra_oe, @Broj_RazlProd, @VlIzl, @Iznos_Razl, @Sifra_nal, @Broj_nal, @Datum_Dok, @Sifra_Art, @PTar, @POsn, @Kolic, @StaraCena, @NovaCena, @DanVredn);
