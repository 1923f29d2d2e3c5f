-- Stand-in for SQL Server: procedure SP_Stavi_1Cena_Dok @sifra_oe, @sifra_dok, @broj_dok,
-- @Dali_I_MagCena, @TrsCena (UnvMater.StaviEdnaCenaDok_CUDNA; printing a document of type 6 or 96 on
-- the fiscal printer with Konfig FiscTrs D or M, IzvFiscPrn, after the retail price is typed): every
-- item of the document gets that retail price (Stavr.TrsCena, DokCena), and with @Dali_I_MagCena D
-- (FiscTrs M) also as its stock price (MagCena).
UPDATE Stavr SET TrsCena = CAST(@TrsCena AS REAL), DokCena = CAST(@TrsCena AS REAL),
                 MagCena = CASE WHEN @Dali_I_MagCena = 'D' THEN CAST(@TrsCena AS REAL) ELSE MagCena END
WHERE DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = CAST(@sifra_oe AS INTEGER)
                AND Sifra_dok = CAST(@sifra_dok AS INTEGER) AND Broj_dok = CAST(@broj_dok AS INTEGER));
