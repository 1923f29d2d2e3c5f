-- Stand-in for SQL Server: procedure SP_IzmeniFixTekstN (BazaFixTekst, a-fixtekst / a-fixtekst-n): a changed fiscal text.
UPDATE FixTekstN SET Ime_FixTekst = @Ime_FixTekst, Fix_Tekst = @Fix_Tekst WHERE Sifra_FixTekst = @Sifra_FixTekst;
