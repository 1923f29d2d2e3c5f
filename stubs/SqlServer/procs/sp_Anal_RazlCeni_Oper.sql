-- Stand-in for SQL Server: procedure sp_Anal_RazlCeni_Oper @Datum_Dok_Od, @Datum_Dok_Do (UnvOper,
-- OpstChkListBox: the operators who made price changes in the range, for the price-change
-- report's and the labels' operator list). The stand-in's price changes (RazlCeni) keep no
-- operator, so the list holds none.
SELECT NULL AS Sifra_Oper WHERE 0;
