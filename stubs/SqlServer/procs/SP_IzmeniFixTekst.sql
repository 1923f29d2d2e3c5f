-- Stand-in for SQL Server: procedure SP_IzmeniFixTekst (BazaFixTekst, a-fixtekst / a-fixtekst-n): a changed fiscal text.
UPDATE FixTekst SET Ime_FixTekst = @Ime_FixTekst, Fix_Tekst = @Fix_Tekst WHERE Sifra_FixTekst = @Sifra_FixTekst;
