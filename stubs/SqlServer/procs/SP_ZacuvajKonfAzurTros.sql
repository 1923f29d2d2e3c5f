-- Stand-in for SQL Server: procedure SP_ZacuvajKonfAzurTros @Sifra_Pat, @Sifra_Oe, @Sifra_Dok,
-- @Sifra_TrosM (BazaKonfAzurTros.DodatnoNov, a-konfazurtros): one rule of the cost centre by
-- partner, unit and document type; an empty code is any.
INSERT INTO KonfAzurTros (Sifra_Pat, Sifra_Oe, Sifra_Dok, Sifra_TrosM)
VALUES (NULLIF(@Sifra_Pat, ''), NULLIF(@Sifra_Oe, ''), NULLIF(@Sifra_Dok, ''), @Sifra_TrosM);
