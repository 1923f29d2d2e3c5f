-- Stand-in for SQL Server: procedure SP_KasStavPecFiscNV @Sifra_Nal, @Broj_Dok, @P_I, @TipBlag, @pec_fisc
-- (a-kasa, after the fiscal receipt is printed; IzvFiscPrn.OznaciIspecatenNaKasa): keeps on the
-- cash-book document's items (KasStav of that journal type, number, in/out and cash book, @TipBlag
-- none: any) how many times it went to the fiscal printer.
UPDATE KasStav SET Pec_Fisc = @pec_fisc
WHERE Sifra_Nal = @Sifra_Nal AND Broj_Dok = @Broj_Dok AND P_I = @P_I AND (@TipBlag IS NULL OR TipBlag = @TipBlag);
