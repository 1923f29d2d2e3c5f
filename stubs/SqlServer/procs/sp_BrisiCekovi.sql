-- Stand-in for SQL Server: procedure sp_BrisiCekovi @Datum_Vnes, @KojaSmetka: removes a day's
-- cheques of a bank account before they are written again, or on delete (a-vnes_cekovi).
DELETE FROM Cekovi WHERE date(Datum_Vnes) = date(@Datum_Vnes) AND KojaSmetka = rtrim(@KojaSmetka);
