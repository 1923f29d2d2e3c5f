-- Stand-in for SQL Server: procedure sp_BrisiStaDokrOdobr (BazaDokrOdobr.CistoBrisiDodatno): removes the
-- article lines of approval @Sifra_Oe/@Sifra_Dok/@Broj_Dok before they are saved again or deleted.
DELETE FROM StaDokrOdobr WHERE Sifra_Oe = @Sifra_Oe AND Sifra_Dok = @Sifra_Dok AND Broj_Dok = @Broj_Dok;
