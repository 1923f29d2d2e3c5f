-- Stand-in for SQL Server: procedure SP_IzmeniKarakterist (BazaKarakt, a-karakt): a changed characteristic.
UPDATE Karakterist SET ImeKarakt = @ImeKarakt, SkrOzn = @SkrOzn, MaxDec = @MaxDec, DefVredn = @DefVredn WHERE Sifra_Karakt = @Sifra_Karakt;
