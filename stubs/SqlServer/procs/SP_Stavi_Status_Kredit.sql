-- Stand-in for SQL Server: procedure SP_Stavi_Status_Kredit @Sifra_Oe, @Broj_Kredit, @Status_Kredit:
-- sets a loan's status and the day it was set (a-zatv-kredit closes a loan).
UPDATE Kredit SET Status_kredit = CAST(@Status_Kredit AS INTEGER), Datum_Status = date('now')
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Broj_kredit = CAST(@Broj_Kredit AS INTEGER);
