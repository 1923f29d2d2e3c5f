-- Stand-in for SQL Server: procedure SP_ZacuvajPrivKoncept: a role's privilege concept.
INSERT INTO PrivKoncept (Sifra_GrKor, NabavniCeni, KatCeniZal, FiltPatnik, IzborKonto, GrOrgIzv, GrOrgF12Art, DozvoliDokCenaIzlez,
    DozvoliOtvZatvRabN, ZabraniPreglTekZal)
VALUES (@Sifra_GrKor, @NabavniCeni, @KatCeniZal, @FiltPatnik, @IzborKonto, @GrOrgIzv, @GrOrgF12Art, @DozvoliDokCenaIzlez,
    @DozvoliOtvZatvRabN, @ZabraniPreglTekZal);
