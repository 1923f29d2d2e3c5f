-- Stand-in for SQL Server: procedure sp_ZacuvajRazlFin, one item of a financial-difference
-- document (BazaFinRazl.CistoDodatnoNov calls it once per item).
INSERT INTO RazlFin (Sifra_oe, Broj_RazlFin, VlIzl, Iznos_Razl, Sifra_nal, Broj_nal, Datum_Dok, Sifra_Art, PTar, POsn)
VALUES (@Sifra_oe, @Broj_RazlFin, @VlIzl, @Iznos_Razl, @Sifra_nal, @Broj_nal, @Datum_Dok, @Sifra_Art, @PTar, @POsn);
