-- Stand-in for SQL Server: procedure sp_PodigniWhmSekciiZaOrged, the sections of the unit @Sifra_Oe
-- (BazaWhmSekcii: the grid of a-sekkonf).
SELECT Sifra_Oe, Solsalix_ID, Solsalix_Ime, Solsalix_BarKod AS Solsalix_Barkod
FROM WhmSekcija WHERE Sifra_Oe = @Sifra_Oe ORDER BY Solsalix_ID;
