-- Stand-in for SQL Server: procedure sp_ZacuvajTransNal (BazaTransNal.ParamOpst): a new transport
-- order; a number already taken in the unit gives way to the next free one, answered in @Broj_Trans.
CREATE TEMP TABLE IF NOT EXISTS tmpTransBroj (Broj INT);
DELETE FROM tmpTransBroj;
INSERT INTO tmpTransBroj
SELECT CASE WHEN EXISTS (SELECT 1 FROM TransNal WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Broj_Trans = CAST(@Broj_Trans AS INTEGER))
            THEN (SELECT MAX(Broj_Trans) + 1 FROM TransNal WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER)) ELSE CAST(@Broj_Trans AS INTEGER) END;
INSERT INTO TransNal (Sifra_OE, Broj_Trans, Vozilo, Sifra_Vid_Voz, Vozac, Sifra_Prev, Datum_TransNal, Oddalecenost, Krajna_Dest, Br_istov_Mesta)
SELECT CAST(@Sifra_OE AS INTEGER), Broj, @Vozilo, @Sifra_Vid_Voz, @Vozac, @Sifra_Prev, @Datum_TransNal, @Oddalecenost, @Krajna_Dest, @Br_istov_Mesta
FROM tmpTransBroj;
SELECT Broj AS Broj_Trans FROM tmpTransBroj;
