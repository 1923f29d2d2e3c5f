-- Stand-in for SQL Server: procedure SP_ZacuvajFixTekst (BazaFixTekst, a-fixtekst / a-fixtekst-n): a new fiscal text.
INSERT INTO FixTekst (Sifra_FixTekst, Ime_FixTekst, Fix_Tekst) VALUES (@Sifra_FixTekst, @Ime_FixTekst, @Fix_Tekst);
