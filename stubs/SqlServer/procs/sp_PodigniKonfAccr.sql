-- Stand-in for SQL Server: procedure sp_PodigniKonfAccr (a-zb-prev-form, ObrZbPrevForm.PopolniTipDok):
-- which unit and type of collective invoice each unit's delivery-note type goes into (KonfAccr).
SELECT Sifra_OE, Sifra_Dok, Sifra_OE_Acc, Sifra_Dok_Acc FROM KonfAccr ORDER BY Sifra_Dok, Sifra_OE;
