-- Stand-in for SQL Server: procedure SP_ZacuvajFixTekstN (BazaFixTekst, a-fixtekst / a-fixtekst-n): a new fiscal text.
INSERT INTO FixTekstN (Sifra_FixTekst, Ime_FixTekst, Fix_Tekst) VALUES (@Sifra_FixTekst, @Ime_FixTekst, @Fix_Tekst);
