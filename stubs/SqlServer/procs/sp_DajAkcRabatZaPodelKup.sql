-- Stand-in for SQL Server: procedure sp_DajAkcRabatZaPodelKup @Sifra_Podelba, @Sifra_Art, @Sifra_Kup,
-- @Datum (UnvMater.DajRabatZaAkcija; the items of a-matdok's invoices and of the orders with Konfig
-- PovRabatiVoGrid 2 and AkciiPodelKup 1): the discount of the article in an active promotion
-- (AkciiPromo, AkciiPromoSta) running on @Datum for the client's division @Sifra_Podelba (KDrugo1)
-- or for every division, the division's own first; no row when none.
-- @Sifra_Kup adds nothing: the client counts through its division, @Sifra_Podelba, which the
-- caller reads from it.
SELECT s.Rabat
FROM AkciiPromo a JOIN AkciiPromoSta s ON s.Ozn_Akcija = a.Ozn_Akcija
WHERE a.Aktivna = 'D' AND s.Sifra_Art_Osnoven = @Sifra_Art
  AND date(@Datum) BETWEEN date(a.Datum_Poc) AND date(a.Datum_Kr)
  AND (a.Sifra_Podelba IS NULL OR a.Sifra_Podelba = CAST(@Sifra_Podelba AS INTEGER))
ORDER BY a.Sifra_Podelba IS NULL, s.Rabat DESC
LIMIT 1;
