-- Stand-in for SQL Server: procedure sp_PodigniAkciiProd (a-matdok with Konfig akciiprodtab, a
-- document loaded: BazaDokr.PodigniAkciiProd): the promotion packages document @DokrID sold.
SELECT Sifra_Art_Paket, Kolic FROM AkciiProd WHERE DokrID = @DokrID ORDER BY rowid;
