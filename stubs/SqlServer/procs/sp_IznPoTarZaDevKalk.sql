-- Stand-in for SQL Server: procedure sp_IznPoTarZaDevKalk @Sifra_OE, @Sifra_DokDK, @Broj_Dok,
-- @So_Opis (obrKniz.NapraviGStav for an import calculation): the financial documents entered under
-- calculation @Broj_Dok of type @Sifra_DokDK in unit @Sifra_OE (ANFINDOK Broj_Kalk, Sifra_DokDK),
-- each with its account, currency, what it owes in denars (IznDen) and in the currency (IznDev),
-- its taxes and kind (TipDevKalk C: customs); the description only with @So_Opis D.
SELECT a.Kto, IFNULL(a.KojaVal, '') AS KojaVal, a.Pobaruva - a.Dolzi AS IznDen, a.Dev_Pobaruva - a.Dev_Dolzi AS IznDev,
       a.Danok1, a.Danok2, IFNULL(a.TipDevKalk, '') AS TipDevKalk, CASE WHEN @So_Opis = 'D' THEN IFNULL(a.Opis, '') ELSE '' END AS Opis
FROM ANFINDOK a
WHERE a.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND a.Broj_Kalk = CAST(@Broj_Dok AS INTEGER) AND a.Sifra_DokDK = CAST(@Sifra_DokDK AS TEXT)
ORDER BY a.AnID;
