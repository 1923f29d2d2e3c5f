-- Stand-in for SQL Server: procedure sp_IzmeniTransNal (BazaTransNal.ParamOpst): a changed transport order.
UPDATE TransNal SET Vozilo = @Vozilo, Sifra_Vid_Voz = @Sifra_Vid_Voz, Vozac = @Vozac, Sifra_Prev = @Sifra_Prev,
    Datum_TransNal = @Datum_TransNal, Oddalecenost = @Oddalecenost, Krajna_Dest = @Krajna_Dest, Br_istov_Mesta = @Br_istov_Mesta
WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Broj_Trans = CAST(@Broj_Trans AS INTEGER);
