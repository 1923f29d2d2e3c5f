-- Stand-in for SQL Server: procedure sp_DajNalogZaDatum (a-zb-mark-prev with Konfig VnesiUplPriTovListi 'D'
-- or 'B', ObrZbMarkPrev.NajdiTekNal: the journal the payments of the day go into): @Broj_Nal and
-- @Tek_Datum_Nal, the journal of type @Sifra_Nal dated @Datum_Nal (the highest number of that day), else
-- the latest journal of the type (its highest number) with its date; the screen opens the next number
-- when the date differs.
SELECT Broj_Nal, Datum_Nal AS Tek_Datum_Nal FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INT)
ORDER BY CASE WHEN date(Datum_Nal) = date(@Datum_Nal) THEN 0 ELSE 1 END, Broj_Nal DESC LIMIT 1;
