-- Stand-in for SQL Server: procedure sp_PodigniSiteGStavOdGkNal @Sifra_Nal, @Broj_Nal
-- (BazaGKNal.PodigniDodatno): the postings of the journal, in their order.
SELECT GStID AS GStId FROM GStav WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER) ORDER BY RbrNalog, GStID;
