-- Stand-in for SQL Server: procedure SP_ZacuvajKarakterist (BazaKarakt, a-karakt): a new characteristic.
INSERT INTO Karakterist (Sifra_Karakt, ImeKarakt, SkrOzn, MaxDec, DefVredn) VALUES (@Sifra_Karakt, @ImeKarakt, @SkrOzn, @MaxDec, @DefVredn);
