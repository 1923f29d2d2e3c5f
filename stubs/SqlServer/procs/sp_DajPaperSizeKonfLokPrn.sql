-- Stand-in for SQL Server: procedure sp_DajPaperSizeKonfLokPrn @Sifra_OE, @Sifra_dok, @ImePC
-- (UnvFunkcii.CustomPaperPrinter; the material documents' print, IzvMater, with Konfig
-- PecCustomPaperSize): the paper, printer and number of copies set for document type @Sifra_dok of
-- unit @Sifra_OE on computer @ImePC (KonfLokPrn); no row when none is set.
SELECT PaperName, ImePrinter, BrKopii FROM KonfLokPrn
WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_dok AS INTEGER) AND ImePC = @ImePC;
