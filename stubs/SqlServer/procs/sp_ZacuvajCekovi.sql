-- Stand-in for SQL Server: procedure sp_ZacuvajCekovi, one cheque of a day's entry for a bank
-- account (a-vnes_cekovi).
INSERT INTO Cekovi (Datum_Vnes, KojaSmetka, Br_Cek, Br_Tekovna, Dat_Dosp, Iznos, Sifra_Ban, Opis)
VALUES (date(@Datum_Vnes), rtrim(@KojaSmetka), @Br_Cek, @Br_Tekovna, @Dat_Dosp, @Iznos, CAST(NULLIF(@Sifra_Ban, '') AS INTEGER), @Opis);
