-- Stand-in for SQL Server: procedure SP_IzmeniPrivKoncept: changes a role's privilege concept.
UPDATE PrivKoncept SET NabavniCeni = @NabavniCeni, KatCeniZal = @KatCeniZal, FiltPatnik = @FiltPatnik, IzborKonto = @IzborKonto,
    GrOrgIzv = @GrOrgIzv, GrOrgF12Art = @GrOrgF12Art, DozvoliDokCenaIzlez = @DozvoliDokCenaIzlez,
    DozvoliOtvZatvRabN = @DozvoliOtvZatvRabN, ZabraniPreglTekZal = @ZabraniPreglTekZal
WHERE Sifra_GrKor = @Sifra_GrKor;
