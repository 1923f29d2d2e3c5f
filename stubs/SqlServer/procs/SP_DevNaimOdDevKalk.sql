-- Stand-in for SQL Server: procedure SP_DevNaimOdDevKalk @Sifra_oe, @Sifra_Dok, @Broj_Kalk
-- (BazaDevKalk: the namings by customs tariff number of an import calculation). The namings
-- (sp_ZacuvajDevNaim) are not stored by the stand-in, so a calculation has none.
SELECT NULL AS carbroj, NULL AS ime, NULL AS opis, NULL AS iznos, NULL AS danok1, NULL AS danok2 WHERE 0;
