-- Stand-in for SQL Server: procedure sp_PodigniBrNal @Sifra_Nal (BazaBrNal): the last journal
-- number of the journal type, kept in BrNal (SP_ZacuvajNalozi raises it).
SELECT CAST(Sifra_Nal AS INTEGER) AS Sifra_Nal, Broj_Nal AS Broj_nal FROM BrNal
WHERE CAST(Sifra_Nal AS INTEGER) = CAST(@Sifra_Nal AS INTEGER);
