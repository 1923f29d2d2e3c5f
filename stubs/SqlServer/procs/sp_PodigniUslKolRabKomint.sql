-- Stand-in for SQL Server: procedure sp_PodigniUslKolRabKomint @Sifra_Kup, @Tip_Podelba
-- (BazaUslKolRabKomint.vb: a-matdok's client with Konfig podelartzarabat V on a unit with OsnUslProd D,
-- MaskDokr.ZemiListaObjIDrugo.vb, takes the client's discount for the document's division): the client's discounts
-- of the kind @Tip_Podelba from UslKolRabKomint, one row a division (its name from Divizii).
SELECT u.Sifra_Podelba AS Sifra_Podelba, IFNULL(d.ImeDiv, '') AS ImePodelba, u.Tip_Podelba AS Tip_Podelba, u.Rabat AS Rabat
FROM UslKolRabKomint u
LEFT JOIN Divizii d ON u.Tip_Podelba = 'V' AND CAST(d.Sifra_Div AS TEXT) = u.Sifra_Podelba
WHERE u.Sifra_Kup = @Sifra_Kup AND u.Tip_Podelba = @Tip_Podelba
ORDER BY u.Sifra_Podelba;
