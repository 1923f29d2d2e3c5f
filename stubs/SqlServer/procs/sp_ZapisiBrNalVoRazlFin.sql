-- Stand-in for SQL Server: procedure sp_ZapisiBrNalVoRazlFin @Sifra_OE, @Broj_RazlFin, @Sifra_Nal,
-- @Broj_Nal: a financial-difference document marked as posted in that journal (ObrKnizRazlFin).
UPDATE RazlFin SET Sifra_nal = @Sifra_Nal, Broj_nal = @Broj_Nal WHERE Sifra_oe = @Sifra_OE AND Broj_RazlFin = @Broj_RazlFin;
