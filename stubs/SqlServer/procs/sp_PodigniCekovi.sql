-- Stand-in for SQL Server: procedure sp_PodigniCekovi @Datum_Vnes, @KojaSmetka: the cheques
-- entered on a day for a bank account (a-vnes_cekovi). BazaCekovi reads the account from the first
-- row (no row: a new entry) and each cheque with its bank's name.
SELECT c.KojaSmetka, c.Br_Cek, c.Br_Tekovna, c.Dat_Dosp, c.Iznos, c.Sifra_Ban, b.ImeBanka, c.Opis
FROM Cekovi c LEFT JOIN Banki b ON b.Sifra_Ban = c.Sifra_Ban
WHERE date(c.Datum_Vnes) = date(@Datum_Vnes) AND c.KojaSmetka = rtrim(@KojaSmetka)
ORDER BY c.rowid;
