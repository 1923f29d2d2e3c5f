-- Stand-in for SQL Server: procedure SP_Stavi_Fisc_Smetka_Broj @sifra_oe, @sifra_dok, @broj_dok,
-- @Broj_Fisk_Str (UnvMater.StaviFiskSmetkaBroj; IzvFiscGeneralen, a document printed on the fiscal
-- printer): the receipt's number the printer gave (with the original receipt's in brackets) is
-- written to the document, Dokr.Broj_Fisk_Str.
UPDATE Dokr SET Broj_Fisk_Str = @Broj_Fisk_Str
WHERE Sifra_oe = CAST(@sifra_oe AS INTEGER) AND Sifra_dok = CAST(@sifra_dok AS INTEGER) AND Broj_dok = CAST(@broj_dok AS INTEGER);
