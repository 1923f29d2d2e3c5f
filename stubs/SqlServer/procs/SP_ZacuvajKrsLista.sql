-- Stand-in for SQL Server: procedure SP_ZacuvajKrsLista (BazaValuti, a-kurs_lista): a new currency.
INSERT INTO KrsLista (SImeVal, ImeVal, BankKod, Zemja, Faktor) VALUES (@SImeVal, @ImeVal, @BankKod, @Zemja, @Faktor);
