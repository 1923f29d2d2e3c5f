-- Stand-in for SQL Server: procedure SP_KasStavPecFisc @Sifra_Nal, @Broj_Dok, @P_I, @TipBlag, @pec_fisc OUTPUT
-- (a-kasa's fiscal receipt of a cash-book document, for the journal types Konfig tar_vo_tipkasa
-- names; IzvFiscPrn.KolkuPatiIspecatenNaKasa): how many times the document (its KasStav items of
-- that journal type, number, in/out and cash book, @TipBlag none: any) went to the fiscal printer.
SELECT COALESCE((SELECT MAX(Pec_Fisc) FROM KasStav WHERE Sifra_Nal = @Sifra_Nal AND Broj_Dok = @Broj_Dok AND P_I = @P_I
                 AND (@TipBlag IS NULL OR TipBlag = @TipBlag)), 0) AS pec_fisc;
