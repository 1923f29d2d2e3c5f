-- Stand-in for SQL Server: procedure sp_PodigniAnFinDokDevKalk @Sifra_OE, @Broj_Kalk, @Sifra_Dok: the
-- financial documents stored with a currency calculation (ANFINDOK of its unit with its number in
-- Broj_Kalk and its type in Sifra_DokDK), with what is paid on them (BazaDevKalk.PodigniFinDok:
-- a-devkalk reopens them by their keys; IzvMater's print of the calculation).
SELECT f.* FROM FinDok f
WHERE f.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND f.Broj_Kalk = CAST(@Broj_Kalk AS INTEGER)
  AND (@Sifra_Dok IS NULL OR CAST(f.Sifra_DokDK AS INTEGER) = CAST(@Sifra_Dok AS INTEGER))
ORDER BY f.Sifra_Dok, f.Broj_Dok;
