-- Stand-in for SQL Server: procedure sp_PodigniFirParal [@ImeBaza] (BazaTenokFirParal: the
-- parallel companies' databases whose clients and articles are shared, and the details of one):
-- the rows of FirParal, all of them or the one of database @ImeBaza, by their order (Rbr).
SELECT Rbr, ImeBaza, ImeFirma, DaliKup, DaliArt, DaliArtCeni, DaliAnal, DaliPodelKup, Sifra_Kup_Za_Izlezna_Faktura,
       Sifra_Kup_Za_Vlezna_Faktura, Sifra_Oe_Za_Vlezna_Faktura
FROM FirParal
WHERE @ImeBaza IS NULL OR ImeBaza = @ImeBaza
ORDER BY Rbr;
