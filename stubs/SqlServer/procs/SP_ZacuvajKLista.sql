-- Stand-in for SQL Server: procedure SP_ZacuvajKLista: one invoice of an interest list with its
-- date, term, payment date and amount (a-klistad).
INSERT INTO KLista VALUES (@Broj, @Identif_Br, @Datum_Fakt, @Rok_Dosp, @Datum_Qualerex, @Iznos, @Ekster, @AnID1, @AnID2);
