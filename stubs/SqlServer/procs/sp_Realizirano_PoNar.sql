-- Stand-in for SQL Server: procedure sp_Realizirano_PoNar @Sifra_OE, @Sifra_Nar, @Broj_Nar
-- (BazaDokr.NamaliZaRealizKolic, a-matdok with Konfig TipNarBO naming the order's type: an order
-- taken over into a document; ObrOtkaziNar): per article how much of the order unit @Sifra_OE,
-- type @Sifra_Nar, number @Broj_Nar the documents made from it have realised (StaNaracReal).
SELECT r.Sifra_Art, SUM(r.Kolic) AS KolicReal
FROM StaNaracReal r JOIN Naracki n ON n.NarID = r.NarId
WHERE n.Sifra_oe = CAST(@Sifra_OE AS INT) AND n.Sifra_nar = CAST(@Sifra_Nar AS INT) AND n.Broj_nar = CAST(@Broj_Nar AS INT)
GROUP BY r.Sifra_Art ORDER BY r.Sifra_Art;
