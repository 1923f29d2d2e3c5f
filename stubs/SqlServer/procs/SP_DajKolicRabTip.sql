-- Stand-in for SQL Server: procedure SP_DajKolicRabTip @sifra_art, @KolicRabTip OUTPUT
-- (UnvMater.KolicRabatTipDaj; a-matdok's and the orders' items, spreading the quantity discount
-- over a document, Konfig kolicrabat_raspr D, in a unit with three discounts): the article's kind
-- from KolicRabTip, K an article of the quantity discount, B one barred from it, N any other.
SELECT COALESCE((SELECT KolicRabTip FROM KolicRabTip WHERE Sifra_Art = @sifra_art), 'N') AS KolicRabTip;
