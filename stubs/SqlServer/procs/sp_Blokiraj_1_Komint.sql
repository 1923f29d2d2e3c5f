-- Stand-in for SQL Server: procedure sp_Blokiraj_1_Komint @Sifra_Kup, @MozeIsporaka (a-blok-komint,
-- ObrBlok_1_Kom): puts the buyer's delivery state and keeps the change in IstorijaBlokKom.
INSERT INTO IstorijaBlokKom (Sifra_Kup, Datum, Bese, MozeIsporaka, Avtomatski)
SELECT Sifra_Kup, datetime('now', 'localtime'), IFNULL(MozeIsporaka, ''), @MozeIsporaka, 'N' FROM Komint WHERE Sifra_Kup = @Sifra_Kup;
UPDATE Komint SET MozeIsporaka = @MozeIsporaka WHERE Sifra_Kup = @Sifra_Kup;
