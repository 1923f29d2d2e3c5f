-- Stand-in for SQL Server: procedure SP_IzmeniKrsLista (BazaValuti, a-kurs_lista): a changed currency.
UPDATE KrsLista SET ImeVal = @ImeVal, BankKod = @BankKod, Zemja = @Zemja, Faktor = @Faktor WHERE SImeVal = @SImeVal;
