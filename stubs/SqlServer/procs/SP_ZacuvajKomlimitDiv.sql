-- Stand-in for SQL Server: procedure SP_ZacuvajKomlimitDiv, a client's credit limit in one division.
INSERT OR REPLACE INTO KomLimitDiv (Sifra_Kup, Sifra_Div, Iznos) VALUES (@Sifra_Kup, @Sifra_Div, @Iznos);
