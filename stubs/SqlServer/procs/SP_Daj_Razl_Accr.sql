-- Stand-in for SQL Server: procedure SP_Daj_Razl_Accr @Dok_Ili_Accr: the distinct unit and type pairs
-- of the collective-invoice set-up (KonfAccr), of the delivery notes (D) or of the collective
-- invoices they go into (A), which PodgPregZbDokr (a-pregl-obicdokr, a-pregl-zbdok) proposes.
SELECT CASE WHEN @Dok_Ili_Accr = 'D' THEN Sifra_OE ELSE MIN(Sifra_OE) END AS Sifra_Oe,
       CASE WHEN @Dok_Ili_Accr = 'D' THEN Sifra_Dok ELSE MIN(Sifra_Dok) END AS Sifra_Dok,
       CASE WHEN @Dok_Ili_Accr = 'D' THEN MIN(Sifra_OE_Acc) ELSE Sifra_OE_Acc END AS Sifra_Oe_Acc,
       CASE WHEN @Dok_Ili_Accr = 'D' THEN MIN(Sifra_Dok_Acc) ELSE Sifra_Dok_Acc END AS Sifra_Dok_Acc
FROM KonfAccr
GROUP BY CASE WHEN @Dok_Ili_Accr = 'D' THEN Sifra_OE ELSE Sifra_OE_Acc END, CASE WHEN @Dok_Ili_Accr = 'D' THEN Sifra_Dok ELSE Sifra_Dok_Acc END
ORDER BY 1, 2;
